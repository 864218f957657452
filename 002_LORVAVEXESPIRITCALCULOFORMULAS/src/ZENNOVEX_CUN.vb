' Computes per-worker payroll day counts and a few amounts for one period. Each method reads and
' writes entries of a concept collection keyed by short codes such as "DNOM", "DVIG", "SEPD" and
' "DAUS". Results are passed on only by setting Total or Cap1 on those entries, and no method
' assigns a return value. Several methods read totals that others write: vacation and absence
' counts feed DVIG and DNOM, those feed SEPD, and DNOM, DPEND, DAUS and DINCAP feed the
' social-security provision. Those entries must therefore be filled before the methods that read
' them run. Any exception is shown in a message box and swallowed, so entries already set before
' the failure stay as they are.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_APP
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.FORMULAS.CALCULO_NOMINA
Imports Minetra_Logic.WorkFLOWS
Imports Minetra_Logic.Reportes
Imports System.Windows.Forms

Partial Public Class ZENNOVEX_CUN
    'Implements I_FORMULARIO

#Region "                     DIAS NORMALES DE TRABAJO "

    ''' <summary>
    ''' Sets DDESC to the number of absence records of type "D" for the worker inside the period's
    ''' cut window. A captured value (Capturado) takes precedence and is copied from Cap1 instead.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            Dim myTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim total As Integer = 0
            If CONCEPTOS.Item("DDESC").Capturado Then
                CONCEPTOS.Item("DDESC").Total = CONCEPTOS.Item("DDESC").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", nothing is counted and DDESC
                ' keeps whatever Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaCorteInicial As Date
                    Dim FechaCorteFinal As Date
                    ' "A" selects the period's cutoff dates. Any other value falls back to the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then ' ALTA
                        FechaCorteInicial = PERIODO.FechaCorteInicial
                        FechaCorteFinal = PERIODO.FechaCorteFinal
                    Else ' ADMINISTRATIVO
                        FechaCorteInicial = PERIODO.FechaInicial
                        FechaCorteFinal = PERIODO.FechaFinal
                    End If
                    ' A last movement inside the window moves the start up to that date, so
                    ' absences before it are not counted. Example: a window of 01/03 to 15/03 with
                    ' a last movement on 10/03 becomes 10/03 to 15/03. A last movement on 20/02
                    ' leaves the window unchanged. Both bounds are inclusive.
                    If myTrabajador.FechaUltimoMov >= FechaCorteInicial And myTrabajador.FechaUltimoMov <= FechaCorteFinal Then
                        FechaCorteInicial = myTrabajador.FechaUltimoMov
                    End If
                    ' The worker key is trimmed, and both dates are written as quoted dd/MM/yyyy
                    ' text. How the comparison on fha194 behaves depends on that column's type in
                    ' the table.
                    Dim Filtro As String = "(cve146='" & myTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    Dim rows() As DataRow = gdtAUSENTISMOSc.Select(Filtro)
                    ' Each matching row counts as one day, so two rows for the same date count as
                    ' two.
                    total = rows.Length
                    CONCEPTOS.Item("DDESC").Total = total
                End If
            End If

        Catch ex As Exception

            MessageBox.Show("c_DDESC_DiasDeDescanso" & ": " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses the same window and counting as the DDESC method above, but for absence rows of type
    ''' "X", and stores the count in DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            Dim myTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim total As Integer = 0
            If CONCEPTOS.Item("DIASX").Capturado Then
                CONCEPTOS.Item("DIASX").Total = CONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaCorteInicial As Date
                    Dim FechaCorteFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then ' ALTA
                        FechaCorteInicial = PERIODO.FechaCorteInicial
                        FechaCorteFinal = PERIODO.FechaCorteFinal
                    Else ' ADMINISTRATIVO
                        FechaCorteInicial = PERIODO.FechaInicial
                        FechaCorteFinal = PERIODO.FechaFinal
                    End If
                    If myTrabajador.FechaUltimoMov >= FechaCorteInicial And myTrabajador.FechaUltimoMov <= FechaCorteFinal Then
                        FechaCorteInicial = myTrabajador.FechaUltimoMov
                    End If
                    Dim Filtro As String = "(cve146='" & myTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    Dim rows() As DataRow = gdtAUSENTISMOSc.Select(Filtro)
                    total = rows.Length
                    CONCEPTOS.Item("DIASX").Total = total
                End If
            End If

        Catch ex As Exception

            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones" & ": " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Counts "V" rows from the global vacation table into DVAC. The window is chosen by
    ''' TipoCorteVacaciones instead of the absence cutoff setting.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            Dim myTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim total As Integer = 0
            If CONCEPTOS.Item("DVAC").Capturado Then
                CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
            Else
                ' Unlike the two absence counts above, this branch runs whatever PagoVigencia
                ' holds.
                Dim FechaCorteInicial As Date
                Dim FechaCorteFinal As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaCorteInicial = PERIODO.FechaCorteInicial
                    FechaCorteFinal = PERIODO.FechaCorteFinal
                Else
                    FechaCorteInicial = PERIODO.FechaInicial
                    FechaCorteFinal = PERIODO.FechaFinal
                End If
                If myTrabajador.FechaUltimoMov >= FechaCorteInicial And myTrabajador.FechaUltimoMov <= FechaCorteFinal Then
                    FechaCorteInicial = myTrabajador.FechaUltimoMov
                End If
                ' The column names differ from the absence table: CLAVE_TRABAJADOR, FECHA and
                ' CLAVE_AUSENTISMO.
                Dim Filtro As String = "(CLAVE_TRABAJADOR='" & myTrabajador.Clave.Trim & "') and (FECHA>='" & Format(FechaCorteInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaCorteFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                Dim rows() As DataRow = gdtVACACIONES.Select(Filtro)
                total = rows.Length
                CONCEPTOS.Item("DVAC").Total = total
            End If


        Catch ex As Exception

            MessageBox.Show("c_DVAC_DiasDeVacaciones" & ": " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Derives payable days DNOM from days worked minus the vacation and absence totals already in
    ''' the collection. DVAC, DIASC, SEPD and the individual absence entries must be computed first.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim ocurrencia As Double = 0
        Dim asentismos As Double = 0
        Dim DNGT As Double = 0

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim myTrabajador As CLS_TRABAJADORc
        Try
            myTrabajador = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS


            ' A captured DNOM wins and is also copied into DVIG, so both entries then hold the
            ' same captured number.
            If CONCEPTOS.Item("DNOM").Capturado Then
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Cap1
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Cap1
            Else
                ' If DVIG was captured, DNOM takes DVIG's current Total. That Total equals the
                ' captured number only if the DVIG method has already run.
                If CONCEPTOS.Item("DVIG").Capturado Then
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then

                        ' With PagoVigencia "SI", ocurrencia and asentismos are still 0 here, so
                        ' DNOM = DiasTrabajados − DVAC + SEPD. Example: 15 days worked, 2 vacation
                        ' days and a seventh-day total of 2 give 15.
                        CONCEPTOS.Item("DNOM").Total = myTrabajador.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                        DNGT = CONCEPTOS.Item("DNOM").Total
                        CONCEPTOS.Item("DNOM").Total = DNGT - (ocurrencia + asentismos) + CONCEPTOS.Item("SEPD").Total

                    Else
                        ' In this branch the base is DiasTrabajados plus SEPD. Vacation plus DIASC
                        ' is subtracted first, the result is clamped at zero, and then the absence
                        ' sum DAUS is subtracted.
                        DNGT = myTrabajador.DiasTrabajados + CONCEPTOS.Item("SEPD").Total
                        ocurrencia = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total
                        asentismos = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                        CONCEPTOS.Item("DNOM").Total = DNGT - ocurrencia

                        ' This clamp happens before DAUS is subtracted, so the final check at the
                        ' end is still needed.
                        If CONCEPTOS.Item("DNOM").Total < 0.0 Then
                            CONCEPTOS.Item("DNOM").Total = 0.0
                        End If
                        ' Each absence Total is mirrored into its Cap1, and DAUS is rebuilt from
                        ' the eight absence entries, replacing any earlier DAUS. Example: base 15,
                        ' DVAC 2, DIASC 0 and absences summing 3 give DNOM 15 − 2 − 3 = 10.
                        CONCEPTOS.Item("DIASF").Cap1 = CONCEPTOS.Item("DIASF").Total
                        CONCEPTOS.Item("DINCAP").Cap1 = CONCEPTOS.Item("DINCAP").Total
                        CONCEPTOS.Item("DIASM").Cap1 = CONCEPTOS.Item("DIASM").Total
                        CONCEPTOS.Item("DIAST").Cap1 = CONCEPTOS.Item("DIAST").Total
                        CONCEPTOS.Item("DIASO").Cap1 = CONCEPTOS.Item("DIASO").Total
                        CONCEPTOS.Item("DIASP").Cap1 = CONCEPTOS.Item("DIASP").Total
                        CONCEPTOS.Item("DIASR").Cap1 = CONCEPTOS.Item("DIASR").Total
                        CONCEPTOS.Item("DIASS").Cap1 = CONCEPTOS.Item("DIASS").Total
                        CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DINCAP").Cap1 + CONCEPTOS.Item("DIASM").Cap1 + CONCEPTOS.Item("DIAST").Cap1 + CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                        CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                        CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                        CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Total - CONCEPTOS.Item("DAUS").Total

                    End If

                End If

            End If

            ' A final floor at zero applies to every branch, including a captured negative value.
            If CONCEPTOS.Item("DNOM").Total < 0.0 Then
                CONCEPTOS.Item("DNOM").Total = 0.0
            End If


        Catch ex As Exception

            MessageBox.Show("c_DNOM_DiasDeNomina(" & myTrabajador.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Adds into concept "49" the totals of every perception concept (type "P") whose key is listed
    ''' in ConceptosPrevisionSocial, then copies the result into EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            Dim myTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            CONCEPTOS = mCONCEPTOS
            'TOTAL DE DIAS
            Dim AE_DIAS As Integer = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total
            ' AE_DIAS is DNOM plus DPEND converted to Integer, so a fractional sum is rounded with
            ' halves going to even (14.5 becomes 14). The minimum-wage product below is truncated
            ' toward zero: 200.75 × 15 = 3011.25 becomes 3011.
            Dim SMD As Double = GetSalarioMinimo_(myTrabajador, PERIODO)
            Dim SMI As Double = SMD * AE_DIAS
            SMI = Decimal.Truncate(SMI)
            'SUMA DEL INGRESO ACUMULADO DE PREVISION SOCIAL
            Dim ClaveConcepto As String
            ' The loop adds onto whatever "49" already holds, because its Total is not reset here.
            ' A second run on the same collection adds the listed totals again.
            For Each CONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ClaveConcepto = CONCEPTO.Clave.Trim & ","
                ' InStr returns a position, nonzero when found. And-ing it with the Boolean
                ' (-1 or 0) keeps it nonzero only for type "P". The list is wrapped in commas so
                ' only a whole key of ConceptosPrevisionSocial matches.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & ClaveConcepto) And (CONCEPTO.TipoConcepto.Trim = "P") Then CONCEPTOS.Item("49").Total += CONCEPTO.Total
            Next
            ' EX49 receives the whole accumulated amount of "49".
            CONCEPTOS.Item("EX49").Total = CONCEPTOS.Item("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DVAC from a non-zero captured Cap1, or otherwise from the worker's DiasVacaciones when
    ''' that is positive. In every other case DVAC is left unchanged; for example, a captured zero
    ''' does not overwrite a total counted earlier.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ALTAS As Integer = 0

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim myTrabajador As CLS_TRABAJADORc
        Try
            myTrabajador = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DVAC").Capturado Then
                If CONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                Dim DIASV As Integer = myTrabajador.DiasVacaciones
                If DIASV > 0 Then
                    CONCEPTOS.Item("DVAC").Total = DIASV
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG as days worked minus vacation, DIASC and DPXP, floored at zero. A captured
    ''' DVIG is copied from Cap1 without the floor.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim AUSENTISMO As Double = 0
        Dim OCURRENCIA As Double = 0
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim myTrabajador As CLS_TRABAJADORc
        Try
            myTrabajador = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            Else
                AUSENTISMO = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPXP").Total
                ' OCURRENCIA is used only for the 15-day rule below and is not subtracted from
                ' DVIG.
                OCURRENCIA = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                CONCEPTOS.Item("DVIG").Total = myTrabajador.DiasTrabajados - AUSENTISMO

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For period categories starting with "Q" while PagoVigencia is "NO", 15 or
                    ' more of these absence days force DVIG to exactly 15, replacing the
                    ' subtraction. Example: DIASF 10 plus DIASO 5 give 15, so DVIG becomes 15
                    ' whatever DiasTrabajados was.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And OCURRENCIA >= 15.0 Then 'Cuando es ocurrencia
                        CONCEPTOS.Item("DVIG").Total = 15.0
                    End If
                End If

                If CONCEPTOS.Item("DVIG").Total < 0.0 Then
                    CONCEPTOS.Item("DVIG").Total = 0.0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & myTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes seventh-day proportions into SEPD and rewrites DAUS. It reads DNOM and DVIG as they
    ''' stand at call time, while DNOM in turn adds SEPD's Total, so the two results depend on which
    ''' method runs first.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIASEPD As Integer = 0
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim myTrabajador As CLS_TRABAJADORc
        Try
            myTrabajador = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            Dim Septimo_Dia As Double
            If gPARAMS02.PagoVigencia = "NO" Then
                Septimo_Dia = CONCEPTOS.Item("DNOM").Total / 6.0
            Else
                Septimo_Dia = CONCEPTOS.Item("DVIG").Total / 6.0
            End If
            ' Cap1 holds DNOM/6 and Total holds DVIG/6 whatever PagoVigencia is. Example: DVIG 12
            ' gives a Total of 2.
            CONCEPTOS.Item("SEPD").Cap1 = CONCEPTOS.Item("DNOM").Total / 6.0
            CONCEPTOS.Item("SEPD").Total = CONCEPTOS.Item("DVIG").Total / 6.0

            ' Periods of exactly seven days get no seventh-day amount.
            If PERIODO.Dias = 7 Then
                CONCEPTOS.Item("SEPD").Cap1 = 0
                CONCEPTOS.Item("SEPD").Total = 0.0
            End If
            ' With PagoVigencia "NO", DAUS becomes the sum of the eight absence entries; otherwise
            ' it becomes the fixed value 7. Either way, any earlier DAUS is replaced.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
            Else
                CONCEPTOS.Item("DAUS").Total = 7
            End If

        Catch ex As Exception

            MessageBox.Show("c_SEPD_SeptimoDia (" & myTrabajador.Clave.Trim & "): " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Sets DAUS from Cap1 when Cap1 is non-zero or captured, otherwise from the worker's
    ''' DiasAusentismo. Running it after the seventh-day method replaces the DAUS that method wrote.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            Dim myTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DAUS").Cap1 <> 0.0 Or CONCEPTOS.Item("DAUS").Capturado Then
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DAUS").Cap1
            Else
                CONCEPTOS.Item("DAUS").Total = myTrabajador.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "PERMISO ESPECIAL"

    ''' <summary>
    ''' Counts the worker's "PE" absences inside the period's own start and end dates into DPE, with
    ''' no cutoff setting and no last-movement adjustment. When there is no absence table, DPE
    ''' becomes 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            Dim myTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim total As Integer = 0
            Dim dtAusentismo As DataTable = myTrabajador.GetAusentismos
            If Not dtAusentismo Is Nothing Then
                ' Unlike the filters above, the dates here are #MM/dd/yyyy# literals compared
                ' against fecha_ausentismo in the worker's own table.
                Dim Filtro As String = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " & "(fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " & "(tipo_ausentismo IN ('PE'))"
                Dim rows() As DataRow = dtAusentismo.Select(Filtro)
                total = rows.Length
            End If
            CONCEPTOS.Item("DPE").Total = total
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC unconditionally, ignoring Capturado, unlike the
    ''' counting method of similar name at the top.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            CONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DINCAP takes Cap1 when it is non-zero or captured, otherwise the worker's DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DINCAP").Cap1 <> 0.0 Or CONCEPTOS.Item("DINCAP").Capturado Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
            Else
                CONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the employer social-security provision from the integrated daily salary, a
    ''' minimum-wage base and percentage rates. Two of its parts go to PROIV and PROCV, and the
    ''' combined sum goes to PIMSP. It reads DAUS, DINCAP, DNOM and DPEND from the collection.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            Dim myTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim CuotaFija As Double
            Dim ExedenteCuota As Double
            Dim PrestacionesDinero As Double
            Dim GastosMedicosPensionados As Double
            Dim InvalidezVida As Double
            Dim CesantiaVejez As Double
            Dim GuarderiasPrestacionesSociales As Double
            Dim CIV As Double
            Dim APINF As Double
            Dim PorcCFP As Double
            Dim PorcCPP As Double
            Dim PorcPDP As Double
            Dim PorcCRPP As Double
            Dim PorcIVP As Double
            Dim PorcGUARD As Double
            Dim PorcRETIRO As Double
            Dim PorcCVP As Double
            Dim PorcAPINF As Double
            Dim SalarioMinimoDF As Double
            Dim PRETIANT As Double
            Dim SMDMAS3 As Double
            Dim SMDX25 As Double
            Dim RiesgoTrabajo As Double

            Dim DiasMes As Integer
            Dim DiasFaltasMes As Integer
            Dim DiasIncapacidadMes As Integer

            SalarioMinimoDF = gPARAMS02.SalarioMinimoDf
            ' The excess quota applies only above 3 × SalarioMinimoDF. From 25 × SalarioMinimoDF
            ' upward, three parts use SalarioMinimoDF × PRETIANT as their base instead of the
            ' salary.
            SMDX25 = SalarioMinimoDF * 25
            SMDMAS3 = SalarioMinimoDF * 3

            DiasMes = Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
            ' AUMENTO stays 0, so it adds nothing to any day count below.
            Dim AUMENTO As Integer = 0

            'Obtenemos los porcentajes
            Dim rows() As DataRow
            ' Picks the rate row with the latest FECHA not after the current moment; the
            ' comparison uses Now converted to text. If no row matches, every percentage stays 0
            ' and every part that uses one comes out 0.
            rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rows.Length > 0 Then
                Dim drper As DataRow = rows(0)
                PorcCFP = drper("cfp")
                PorcCPP = drper("cpp")
                PorcPDP = drper("pdp")
                PorcCRPP = drper("crpp")
                PorcIVP = drper("ivp")
                PorcGUARD = drper("guard")
                PRETIANT = drper("ivst")
                ' Only retiro, cvp and APINF tolerate DBNull, which is treated as 0. The other
                ' columns are assigned directly.
                PorcRETIRO = IIf(Not IsDBNull(drper("retiro")), drper("retiro"), 0)
                PorcCVP = IIf(Not IsDBNull(drper("cvp")), drper("cvp"), 0)
                PorcAPINF = IIf(Not IsDBNull(drper("APINF")), drper("APINF"), 0)
            End If
            ' Non-incapacity absences are DAUS minus DINCAP, converted to Integer. Example: Dias
            ' 15, DAUS 3 and DINCAP 1 give 2 such absences. The fixed and excess quotas then use
            ' 14 days, and the absence-sensitive parts use 12.
            DiasFaltasMes = CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DINCAP").Total
            DiasIncapacidadMes = CONCEPTOS.Item("DINCAP").Total
            'Obtenemos los porcentajes del Riesgo de Trabajo para el Registro Patronal
            rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The work-risk rate comes from the first row for this worker's untrimmed key, or is 0
            ' if there is none.
            If rows.Length > 0 Then
                Dim DRRiesgoTrabajo As DataRow = rows(0)
                RiesgoTrabajo = DRRiesgoTrabajo("RIESGO_TRABAJO")
            Else
                RiesgoTrabajo = 0
            End If
            ' Each rate is a percentage, so it is divided by 100 before being multiplied by the
            ' base and the days.
            CuotaFija = SalarioMinimoDF * (PERIODO.Dias + AUMENTO - DiasIncapacidadMes) * (PorcCFP / 100)
            ' The test is strictly greater, so a salary of exactly 3 × SalarioMinimoDF produces no
            ' excess. Example: a base of 200 and a salary of 650 give (650 − 600) × days ×
            ' PorcCPP/100.
            If (mTRABAJADOR.SueldoIntegrado > SMDMAS3) Then
                ExedenteCuota = (mTRABAJADOR.SueldoIntegrado - SMDMAS3) * (PERIODO.Dias + AUMENTO - DiasIncapacidadMes) * (PorcCPP / 100)
            Else
                ExedenteCuota = 0
            End If
            GastosMedicosPensionados = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AUMENTO - DiasIncapacidadMes) * (PorcPDP / 100)
            InvalidezVida = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AUMENTO - DiasIncapacidadMes) * (PorcCRPP / 100)
            PrestacionesDinero = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AUMENTO - ((DiasIncapacidadMes) + (DiasFaltasMes))) * (RiesgoTrabajo / 100)
            ' At or above 25 × SalarioMinimoDF the base switches to SalarioMinimoDF × PRETIANT;
            ' below that threshold the salary itself is used.
            If mTRABAJADOR.SueldoIntegrado >= SMDX25 Then
                CesantiaVejez = SalarioMinimoDF * PRETIANT * (PERIODO.Dias - ((DiasIncapacidadMes) + (DiasFaltasMes))) * (PorcIVP / 100)
            Else
                CesantiaVejez = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AUMENTO - ((DiasIncapacidadMes) + (DiasFaltasMes))) * (PorcIVP / 100)
            End If
            GuarderiasPrestacionesSociales = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AUMENTO - ((DiasIncapacidadMes) + (DiasFaltasMes))) * (PorcGUARD / 100)
            If mTRABAJADOR.SueldoIntegrado >= SMDX25 Then
                CIV = SalarioMinimoDF * PRETIANT * (PERIODO.Dias + AUMENTO - ((DiasIncapacidadMes) + (DiasFaltasMes))) * (PorcCVP / 100)
                APINF = SalarioMinimoDF * PRETIANT * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + AUMENTO) * (PorcAPINF / 100)
            Else
                CIV = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AUMENTO - ((DiasIncapacidadMes) + (DiasFaltasMes))) * (PorcCVP / 100)
                APINF = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + AUMENTO) * (PorcAPINF / 100)
            End If

            ' PROIV and PROCV hold CesantiaVejez and CIV separately, and both amounts are also
            ' included in PIMSP.
            CONCEPTOS.Item("PROIV").Total = CesantiaVejez
            CONCEPTOS.Item("PROCV").Total = CIV
            CONCEPTOS.Item("PIMSP").Total = CuotaFija + ExedenteCuota + GastosMedicosPensionados + InvalidezVida + PrestacionesDinero + CesantiaVejez + GuarderiasPrestacionesSociales + CIV
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


End Class
