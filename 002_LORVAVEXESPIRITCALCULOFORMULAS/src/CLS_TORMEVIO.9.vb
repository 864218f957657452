' Payroll concept formulas for one worker and one period. Each method looks up its concept in the
' collection passed in and writes the result into that item's Total, and for day counts into Cap1
' as well. No method assigns a return value, so results reach the caller only through the
' collection. Most deductions copy a hand-captured amount. The day-count methods count the
' worker's rows in global absence and incapacity tables inside a date window, then cap the count.
' Rounding reads TOTA and DEDU, so those must already be computed when it runs. Each method
' catches its own exceptions and shows a message box, so values written before a failure stay in
' place.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCTIONS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO


#Region "*********** GASTOS MEDICOS MAYORES (83) *************"

    ''' <summary>
    ''' Deduction 83 is taken directly from capture. If the item was captured, Total becomes the
    ''' first captured amount, Cap1. If it was not captured, Total is not touched, so any value
    ''' already in the collection survives. The worker and period arguments are not read.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try



            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                ' Capturado decides whether a manual entry exists. Without it, this method writes
                ' nothing, so a reset of Total for uncaptured items has to happen elsewhere.
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With

        Catch ex As Exception
            ' The exception is shown to the user and not rethrown, so the caller keeps going with
            ' whatever is in the collection.
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** DUPLICADO GAFETE (84) *************"

    ''' <summary>
    ''' Deduction 84 follows the same capture-copy rule as 83. Total equals Cap1 only when the item
    ''' is captured, and is otherwise left as it was.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try



            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With

        Catch ex As Exception
            ' Any failure, including one raised by the lookup of "84", ends up in this message and
            ' the run continues.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** LITE SUPPORT (84A) *************"

    ''' <summary>
    ''' Concept key "84A" is alphanumeric, so it must match the collection key exactly, letter case
    ''' included if the collection is case sensitive. When captured, Total mirrors Cap1. For
    ''' example, Cap1 = 250 gives Total = 250.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try



            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** NOTAS DE CONSUMO (69) *************"

    ''' <summary>
    ''' Deduction 69 copies the captured amount into Total. An uncaptured item keeps its previous
    ''' Total, which may be non-zero from an earlier pass.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try



            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** CUOTA EMME (73) *************"

    ''' <summary>
    ''' Deduction 73 uses the same capture-copy rule. Only Cap1 is used; any other captured field is
    ''' ignored here.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try



            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** HRS NO LABORADAS *************"

    ''' <summary>
    ''' Hours not worked are charged in one of two ways: captured hours times an hourly rate, or a
    ''' captured fixed amount. The fixed amount wins when both are present.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With CONCEPTOS
                ' Total is cleared first. This way an uncaptured item, or one captured with zeros,
                ' ends at 0 instead of keeping a stale amount. This reset is unlike the plain
                ' capture-copy deductions in this class.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0 Then
                        ' Cap1 holds hours. The daily salary divided by 8 gives the hourly rate.
                        ' For example, SueldoDiario 400 gives 50 per hour, and Cap1 = 3 gives
                        ' Total = 150.
                        .Item("77").Total = (TRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1
                    End If
                    ' A non-zero Cap2 replaces whatever the hour calculation produced. For
                    ' example, Cap1 = 3 and Cap2 = 200 give Total = 200, not 150.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** REPOSICION DE TARJETA DE VALES *************"

    ''' <summary>
    ''' Card replacement deduction 85. When captured, Total = Cap1. When not captured, nothing is
    ''' written.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** REPOSICION DE TARJETA DE NOMINA *************"

    ''' <summary>
    ''' Card replacement deduction 86 uses the same rule as 85: the captured Cap1 becomes Total, and
    ''' an uncaptured item is left alone.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** FONDO FIJO *************"

    ''' <summary>
    ''' Deduction 87 copies the captured amount into Total. There is no cap or sign check, so a
    ''' negative capture passes through unchanged.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** DESCUENTO DE ANTICIPO DE NOMINA (90) *************"

    ''' <summary>
    ''' Advance deduction 90. When captured, Total = Cap1, with no adjustment for the period or the
    ''' worker.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** DESCUENTO DE ANTICIPO DE NOMINA (91) *************"

    ''' <summary>
    ''' Deduction 91 applies the same capture-copy rule to its own key "91", independently of
    ''' concept 90.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** SOBREGIRO *************"

    ''' <summary>
    ''' Deduction 99 ignores the capture flag. Its amount is always fetched from the stored
    ''' overdraft for this worker and period.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim BONO As Double

            With CONCEPTOS
                ' The lookup uses the trimmed worker key, the period's current sequence and the
                ' period key. The result overwrites Cap1, so any hand-entered value is replaced on
                ' every run.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, PERIODO.Clave)
                ' Total simply mirrors the fetched Cap1. For example, a fetched 320.75 gives Total
                ' = 320.75.
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** REDONDEO DEL TOTAL: PARA TRABAJADORES CON PAGO EN EFECTIVO *************"

    ''' <summary>
    ''' Rounds the net total to whole units for workers paid in cash, and books the removed cents as
    ''' a deduction adjustment. It reads TOTA and DEDU, so it has to run after both are final.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' The comparison ignores surrounding spaces and letter case, so " efectivo " also
            ' qualifies. For any other payment type, TOTA, DEDU and REDO are left unchanged.
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then

                ' Math.Round with no mode uses round-half-to-even. For example, 1234.50 rounds to
                ' 1234, while 1235.50 rounds to 1236.
                Dim auxTota As Double = Math.Round(CONCEPTOS("TOTA").Total, 0)
                ' The difference must be taken from the unrounded TOTA, before TOTA is overwritten
                ' below. For example, 1234.56 minus 1235 gives -0.44, and 1234.40 minus 1234 gives
                ' 0.40.
                Dim auxRedo As Double = CONCEPTOS("TOTA").Total - auxTota
                ' Rounding to cents strips binary floating-point noise left by the subtraction,
                ' such as -0.4399999.
                auxRedo = Math.Round(auxRedo, 2)

                CONCEPTOS("REDO").Total = auxRedo
                CONCEPTOS("TOTA").Total = auxTota
                ' DEDU is raised by the positive difference or lowered by the negative one. With
                ' TOTA 1234.56, REDO becomes -0.44, TOTA becomes 1235, and DEDU drops by 0.44.
                CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total

            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** DIAS AGUINALDO *************"

    ''' <summary>
    ''' Aguinaldo days come only from capture. When captured, Total = Cap1. Otherwise the item is
    ''' left as it was. The worker and period locals are not used.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** DIAS PTU *************"

    ''' <summary>
    ''' PTU days follow the same rule: Total takes Cap1 only when the item was captured.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try

    End Function

#End Region


#Region "*********** DIAS FALTA INJUSTIFICADA *************"

    ''' <summary>
    ''' Unjustified absence days. A captured value wins. Otherwise, when PagoVigencia is "NO", the
    ''' method counts type 'F' rows for the worker in gdtFALTAS within the period window. When
    ''' PagoVigencia is anything else and there is no capture, nothing is written.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim I As Integer = 0
            With CONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1

                Else

                    ' The string comparison is exact, so "No" or "no " do not match and skip the
                    ' count.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sFiltro As String
                        Dim aux As DataRow()
                        Dim sFechaInicial, sFechaFinal As Date

                        ' TipoCorteAusentismo "A" counts absences over the period's cutoff dates.
                        ' Any other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            sFechaInicial = PERIODO.FechaCorteInicial
                            sFechaFinal = PERIODO.FechaCorteFinal
                        Else
                            sFechaInicial = PERIODO.FechaInicial
                            sFechaFinal = PERIODO.FechaFinal
                        End If

                        ' If the worker's last movement falls inside the window, counting starts
                        ' on that date. For example, with a window of 01/03 to 15/03 and a
                        ' movement on 10/03, only 10/03 to 15/03 is searched. A movement outside
                        ' the window leaves it unchanged.
                        If TRABAJADOR.FechaUltimoMov >= sFechaInicial And TRABAJADOR.FechaUltimoMov <= sFechaFinal Then
                            sFechaInicial = TRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter matches the trimmed worker key against cve146, dates against
                        ' fha194 written as dd/MM/yyyy text, and tipo 'F'. Any quote character in
                        ' the key would end up inside this expression text.
                        sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(sFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(sFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                        aux = gdtFALTAS.Select(sFiltro)

                        ' The count is the number of matching rows, with each row taken as one
                        ' day.
                        I = aux.Length

                        ' For payroll type "1" the count is capped at 6. For example, 8 rows give
                        ' 6 and 4 rows give 4. Other payroll types are not capped.
                        If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                            I = 6
                        End If

                        ' Cap1 is written as well as Total, so the computed count looks like a
                        ' captured value to anything that reads Cap1 later.
                        .Item("DIASF").Cap1 = I
                        .Item("DIASF").Total = I

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function

#End Region


#Region "*********** DIAS PERMISO PATERNIDAD (TABLA DE AUSENTISMOS) *************"

    ''' <summary>
    ''' Paternity leave days. A captured value wins. Otherwise the method counts tipo 'PP' rows in
    ''' gdtAUSENTISMOSc. Unlike the other day counts here, this count does not depend on
    ''' PagoVigencia and is not capped.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO

            Dim I As Integer = 0


            With CONCEPTOS
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else

                    Dim sFiltro As String
                    Dim aux As DataRow()
                    Dim sFechaInicial, sFechaFinal As Date

                    ' Uses the same absence cutoff switch as DIASF: "A" selects the cutoff dates,
                    ' and anything else selects the period dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        sFechaInicial = PERIODO.FechaCorteInicial
                        sFechaFinal = PERIODO.FechaCorteFinal
                    Else
                        sFechaInicial = PERIODO.FechaInicial
                        sFechaFinal = PERIODO.FechaFinal
                    End If

                    ' A last movement inside the window moves the start forward to that date, so
                    ' days before it are not counted.
                    If TRABAJADOR.FechaUltimoMov >= sFechaInicial And TRABAJADOR.FechaUltimoMov <= sFechaFinal Then
                        sFechaInicial = TRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter uses the same column names and date text format as the absence
                    ' table, but different type code 'PP'.
                    sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(sFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(sFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    aux = gdtAUSENTISMOSc.Select(sFiltro)

                    I = aux.Length

                    ' The uncapped row count goes to both Cap1 and Total. For example, 10 matching
                    ' rows give 10 days even on a six-day payroll.
                    .Item("DPXP").Cap1 = I
                    .Item("DPXP").Total = I
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function

#End Region


#Region "*********** DIAS INCAPACIDAD EG *************"

    ''' <summary>
    ''' General illness incapacity days. A captured value wins. Otherwise, when PagoVigencia is
    ''' "NO", the method counts incapacity rows of tipo 'I' and clasificacion 'E' in
    ''' gdtINCAPACIDADES.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim I As Integer = 0
            With CONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1

                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sFiltro As String
                        Dim aux As DataRow()
                        Dim sFechaInicial, sFechaFinal As Date

                        ' Incapacities use their own switch, TipoCorteIncapacidades, rather than
                        ' the absence one. "A" selects the cutoff dates.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            sFechaInicial = PERIODO.FechaCorteInicial
                            sFechaFinal = PERIODO.FechaCorteFinal
                        Else
                            sFechaInicial = PERIODO.FechaInicial
                            sFechaFinal = PERIODO.FechaFinal
                        End If

                        If TRABAJADOR.FechaUltimoMov >= sFechaInicial And TRABAJADOR.FechaUltimoMov <= sFechaFinal Then
                            sFechaInicial = TRABAJADOR.FechaUltimoMov
                        End If

                        ' This table uses the columns CLAVE_TRABAJADOR and FECHA instead of cve146
                        ' and fha194. The date bounds are the same dd/MM/yyyy text.
                        sFiltro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(sFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(sFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                        aux = gdtINCAPACIDADES.Select(sFiltro)

                        I = aux.Length

                        ' The caps here depend on the first letter of the period category, not on
                        ' the worker's payroll type. A category starting with "S" caps the count
                        ' at 6. An empty category matches no cap.
                        If Mid(PERIODO.Categoria, 1, 1) = "S" And I > 6 Then
                            I = 6
                        End If

                        ' For example, on a "Q" period a worker with CategoriaFactor "C" and 18
                        ' rows gets 15 days, but only while PagoConfianza is on. Otherwise all 18
                        ' are kept.
                        If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then    'Para los trabajadores de confianza se toman solo los primeros 15 días.
                            If I > 15 Then
                                I = 15
                            End If
                        End If

                        ' Cap1 and Total receive the same capped count.
                        .Item("DINCAP").Cap1 = I
                        .Item("DINCAP").Total = I
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function

#End Region


#Region "*********** DIAS INCAPACIDAD MATERNIDAD *************"

    ''' <summary>
    ''' Maternity incapacity days. The logic matches DIAS INCAPACIDAD EG, except that rows are
    ''' filtered on clasificacion 'M'. A captured value overrides the count.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim I As Integer = 0
            With CONCEPTOS
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1

                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sFiltro As String
                        Dim aux As DataRow()
                        Dim sFechaInicial, sFechaFinal As Date

                        ' The window is again chosen by TipoCorteIncapacidades, and the start
                        ' moves to the last movement when that movement falls inside the window.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            sFechaInicial = PERIODO.FechaCorteInicial
                            sFechaFinal = PERIODO.FechaCorteFinal
                        Else
                            sFechaInicial = PERIODO.FechaInicial
                            sFechaFinal = PERIODO.FechaFinal
                        End If

                        If TRABAJADOR.FechaUltimoMov >= sFechaInicial And TRABAJADOR.FechaUltimoMov <= sFechaFinal Then
                            sFechaInicial = TRABAJADOR.FechaUltimoMov
                        End If

                        ' The only difference from the EG filter is clasificacion 'M'. Each
                        ' matching row counts as one day.
                        sFiltro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(sFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(sFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                        aux = gdtINCAPACIDADES.Select(sFiltro)

                        I = aux.Length

                        ' For an "S" period the count is capped at 6. For example, a full month of
                        ' maternity rows on that period still yields 6.
                        If Mid(PERIODO.Categoria, 1, 1) = "S" And I > 6 Then
                            I = 6
                        End If

                        If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then    'Para los trabajadores de confianza se toman solo los primeros 15 días.
                            If I > 15 Then
                                I = 15
                            End If
                        End If

                        ' When PagoVigencia is not "NO", execution never reaches this point, so
                        ' Cap1 and Total keep their earlier values.
                        .Item("DIASM").Cap1 = I
                        .Item("DIASM").Total = I
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function

#End Region


#Region "*********** DIAS INCAPACIDAD RT *************"

    ''' <summary>
    ''' Work-risk incapacity days. This uses the same flow as the other incapacity counts, filtered
    ''' on clasificacion 'T'.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim I As Integer = 0
            With CONCEPTOS
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1

                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim sFiltro As String
                        Dim aux As DataRow()
                        Dim sFechaInicial, sFechaFinal As Date

                        ' TipoCorteIncapacidades "A" selects cutoff dates. Any other value selects
                        ' the period dates.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            sFechaInicial = PERIODO.FechaCorteInicial
                            sFechaFinal = PERIODO.FechaCorteFinal
                        Else
                            sFechaInicial = PERIODO.FechaInicial
                            sFechaFinal = PERIODO.FechaFinal
                        End If

                        If TRABAJADOR.FechaUltimoMov >= sFechaInicial And TRABAJADOR.FechaUltimoMov <= sFechaFinal Then
                            sFechaInicial = TRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter differs from the maternity and EG filters only in
                        ' clasificacion 'T'.
                        sFiltro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(sFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(sFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                        aux = gdtINCAPACIDADES.Select(sFiltro)

                        I = aux.Length

                        ' Both caps apply in sequence. A period category starting with "S" caps at
                        ' 6. A "Q" period caps at 15 for a worker with CategoriaFactor "C" while
                        ' PagoConfianza is on.
                        If Mid(PERIODO.Categoria, 1, 1) = "S" And I > 6 Then
                            I = 6
                        End If

                        If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then    'Para los trabajadores de confianza se toman solo los primeros 15 días.
                            If I > 15 Then
                                I = 15
                            End If
                        End If

                        ' The capped count is stored in Cap1 and Total.
                        .Item("DIAST").Cap1 = I
                        .Item("DIAST").Total = I
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function

#End Region


#Region "*********** DIAS PERMISO SOLIDARIO *************"

    ''' <summary>
    ''' Paid solidarity leave days. A captured value wins. Otherwise, when PagoVigencia is "NO", the
    ''' method counts tipo 'O' rows in gdtFALTAS, the same table used for unjustified absences.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim I As Integer = 0

            With CONCEPTOS
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sFiltro As String
                        Dim aux As DataRow()
                        Dim sFechaInicial, sFechaFinal As Date

                        ' The absence cutoff switch applies here, not the incapacity one.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            sFechaInicial = PERIODO.FechaCorteInicial
                            sFechaFinal = PERIODO.FechaCorteFinal
                        Else
                            sFechaInicial = PERIODO.FechaInicial
                            sFechaFinal = PERIODO.FechaFinal
                        End If

                        If TRABAJADOR.FechaUltimoMov >= sFechaInicial And TRABAJADOR.FechaUltimoMov <= sFechaFinal Then
                            sFechaInicial = TRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter matches DIASF except for type code 'O', so the two counts
                        ' never share a row.
                        sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(sFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(sFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                        aux = gdtFALTAS.Select(sFiltro)

                        I = aux.Length
                        ' The cap of 6 applies only when the worker's payroll type is "1", the
                        ' same as for DIASF.
                        If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                            I = 6
                        End If
                        .Item("DIASO").Cap1 = I
                        .Item("DIASO").Total = I
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function

#End Region


#Region "*********** DIAS PERMISO SIN SUELDO *************"

    ''' <summary>
    ''' Unpaid leave days. A captured value wins. Otherwise, when PagoVigencia is "NO", the method
    ''' counts tipo 'P' rows in gdtFALTAS.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim I As Integer = 0

            With CONCEPTOS
                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sFiltro As String
                        Dim aux As DataRow()
                        Dim sFechaInicial, sFechaFinal As Date

                        ' TipoCorteAusentismo "A" counts over the cutoff dates. Any other value
                        ' counts over the period dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            sFechaInicial = PERIODO.FechaCorteInicial
                            sFechaFinal = PERIODO.FechaCorteFinal
                        Else
                            sFechaInicial = PERIODO.FechaInicial
                            sFechaFinal = PERIODO.FechaFinal
                        End If

                        If TRABAJADOR.FechaUltimoMov >= sFechaInicial And TRABAJADOR.FechaUltimoMov <= sFechaFinal Then
                            sFechaInicial = TRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter matches the other gdtFALTAS counts except for type code 'P'.
                        sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(sFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(sFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                        aux = gdtFALTAS.Select(sFiltro)

                        I = aux.Length
                        ' For example, 7 'P' rows for a payroll type "1" worker give 6 days. On
                        ' other payroll types all 7 are kept.
                        If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                            I = 6
                        End If
                        ' Cap1 and Total both receive the count, so later formulas see it as if it
                        ' had been captured.
                        .Item("DIASP").Cap1 = I
                        .Item("DIASP").Total = I
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function

#End Region


End Class
