' Holds payroll concept formulas for one worker and one period. The first two turn the net to pay
' into a whole amount and charge the removed fraction to deductions. The rest count absence and
' incapacity days by filtering global DataTables on worker key, an inclusive date window and a
' type code. Every function reads the worker, period and the shared concept collection, writes its
' result into named entries (Total, often Cap1), shows any exception in a MessageBox and returns
' Nothing. DAUS only adds DIASF, DIASO, DIASP, DIASR and DIASS, so those must be computed before
' it.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_DECLARACIONES
Imports LORVAVEX.ESPIRIT.CLS_FORMULARIO.TipoConcepto
Imports LORVAVEX.ESPIRIT.CLS_FORMULARIO.TipoFPConcepto

Partial Public Class CLS_TALVIVEL : Implements I_FORMULARIO

#Region "AJUSTES Y REDONDEO"

    ''' <summary>
    ''' Ajuste del neto a pagar a un numero entero
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Truncates the net to pay toward zero after adding the worker's AJUSTE_anterior, stores
        ' the removed fraction in AJUS and adds it to DEDU. Example: TOTA 1234.75 plus
        ' AJUSTE_anterior 0.10 gives 1234.85, so ENTERO is 1234, AJUS is 0.85, TOTA becomes 1234
        ' and DEDU grows by 0.85. For a negative sum such as -3.4, truncation gives -3 and AJUS is
        ' -0.4.
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ENTERO As Integer

            ' TipoPago is trimmed and upper-cased, so " efectivo " also matches; any other value,
            ' including an empty one, goes to the CHEQ branch. A Nothing TipoPago throws on Trim
            ' and ends up in the Catch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' CInt raises an overflow outside the Integer range, which the Catch reports,
                ' leaving every concept unchanged.
                ENTERO = CInt(Decimal.Truncate(CDec(CONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                ' AJUS is computed from TOTA before TOTA is overwritten, so the two statements
                ' cannot swap order.
                CONCEPTOS("AJUS").Total = CONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - ENTERO
                CONCEPTOS("TOTA").Total = ENTERO
                ' Adding the removed fraction to DEDU keeps deductions plus the new whole net
                ' equal to the old amount.
                CONCEPTOS("DEDU").Total += CONCEPTOS("AJUS").Total
            Else
                ' Same truncation on CHEQ for non-cash workers; TOTA is not touched in this
                ' branch.
                ENTERO = CInt(Decimal.Truncate(CDec(CONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                CONCEPTOS("AJUS").Total = CONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - ENTERO
                CONCEPTOS("CHEQ").Total = ENTERO
                CONCEPTOS("DEDU").Total += CONCEPTOS("AJUS").Total
            End If

        Catch EX As Exception
            ' The error is only displayed, so any assignment made before the failing statement
            ' stays in the collection and the caller continues.
            MessageBox.Show("d_AJUS_AJUSTES_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Redondeo del neto a pagar en efectivo
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rounds the cash net to the nearest whole unit instead of truncating it, records the
        ' difference in REDO and adds it to DEDU. For workers not paid in cash, nothing is written
        ' and REDO keeps its previous value.
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIFERENCIA As Double
            Dim REDONDEADO As Double

            ' If d_AJUS_AJUSTES_ already ran for a cash worker, TOTA is whole and REDO comes out
            ' as 0.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round on a Double defaults to banker's rounding. 1234.5 rounds to 1234 with
                ' REDO 0.50, 1235.5 rounds to 1236 with REDO -0.50, and 1234.6 rounds to 1235.
                REDONDEADO = Math.Round(CONCEPTOS("TOTA").Total, 0)
                DIFERENCIA = CONCEPTOS("TOTA").Total - REDONDEADO
                ' Rounding to two decimals strips binary noise. 1234.6 - 1235 evaluates to about
                ' -0.40000000000009, which becomes -0.4.
                DIFERENCIA = Math.Round(DIFERENCIA, 2)
                ' A negative REDO means the net was rounded up, so the DEDU addition below
                ' actually lowers deductions.
                CONCEPTOS("REDO").Total = DIFERENCIA
                CONCEPTOS("TOTA").Total = REDONDEADO
                ' Adds the signed difference to DEDU, so deductions absorb whatever the rounding
                ' took from, or gave to, the net.
                CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total
            End If

        Catch EX As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & EX.Message)
        End Try
    End Function

#End Region

#Region "DIAS AUSENTISMO"

    ''' <summary>
    ''' Dias de ausentismo por faltas 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts unjustified absences as rows of type 'F' in gdtFALTAS for the worker within the
        ' period window. The result goes to both Cap1 and Total of DIASF so that DAUS can sum
        ' either one.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date

            ' A captured value overrides the calculation: Total copies Cap1 and the table is not
            ' queried.
            If CONCEPTOS("DIASF").Capturado = True Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
                Exit Function
            End If

            ' The count runs only when PagoVigencia is exactly "NO". Otherwise neither Cap1 nor
            ' Total is written, and the values already in the collection remain.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' "A" selects the period's cut-off dates. Any other value uses the period's own
                ' start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHAINI = PERIODO.FechaCorteInicial
                    FECHAFIN = PERIODO.FechaCorteFinal
                Else
                    FECHAINI = PERIODO.FechaInicial
                    FECHAFIN = PERIODO.FechaFinal
                End If

                ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
                If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                    ' A last-movement date inside the window moves the start up to that date, so
                    ' only records from it to the end are counted. A date outside the window
                    ' leaves the window as it was.
                    FECHAINI = TRABAJADOR.FechaUltimoMov
                End If

                Dim FILTRO As String
                ' Both bounds are inclusive DataTable.Select date literals. Example: with a window
                ' from the 1st to the 7th, rows dated the 1st, 4th and 7th all match.
                FILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(FECHAINI, "MM/dd/yyyy") & "# and fha194<=#" & Format(FECHAFIN, "MM/dd/yyyy") & "#) and (tipo ='F')"
                ' Each matching row counts as one day, so two rows on the same date add two.
                Dim RR() As DataRow = MOD_TABLAS.gdtFALTAS.Select(FILTRO)

                I = RR.Length

                ' For payroll type "1" the count is capped at 6: 8 rows give 6, while 5 rows stay
                ' 5.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                    I = 6
                End If
                CONCEPTOS("DIASF").Cap1 = I
                CONCEPTOS("DIASF").Total = I
            End If

        Catch EX As Exception
            ' On failure DIASF keeps whatever it held, and DAUS will sum that value.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dias de ausentismo por paternidad
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************
        'Variable:  DPXP
        'Concepto:  Dias de ausentismo por permiso de paternidad
        'Formula:   CONCEPTOS("DPXP").Cap1
        '***********************************************************
        Try
            ' Counts paternity-leave rows of type 'PP' in gdtAUSENTISMOSc. Unlike the other
            ' absence counts here, it runs whatever PagoVigencia holds and has no cap for payroll
            ' type "1".
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date

            If CONCEPTOS("DPXP").Capturado = True Then
                CONCEPTOS("DPXP").Total = CONCEPTOS("DPXP").Cap1
                Exit Function
            End If

            ' Uses the same absence cut-off switch as the fault counts.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                FECHAINI = PERIODO.FechaCorteInicial
                FECHAFIN = PERIODO.FechaCorteFinal
            Else
                FECHAINI = PERIODO.FechaInicial
                FECHAFIN = PERIODO.FechaFinal
            End If

            ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
            If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                FECHAINI = TRABAJADOR.FechaUltimoMov
            End If
            Dim FILTRO As String
            FILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(FECHAINI, "MM/dd/yyyy") & "# and fha194<=#" & Format(FECHAFIN, "MM/dd/yyyy") & "#) and (tipo ='PP')"
            ' This table uses the same cve146 and fha194 column names as gdtFALTAS, as the filter
            ' above shows.
            Dim RR() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(FILTRO)

            I = RR.Length

            CONCEPTOS("DPXP").Cap1 = I
            CONCEPTOS("DPXP").Total = I

        Catch EX As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dias de incapacidad
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************
        'Variable:  DINCAP
        'Concepto:  Dias de incapacidad
        'Formula:   CONCEPTOS("DINCAP").Cap1
        '***********************************************************

        Try
            ' Counts general incapacity rows of type 'I' in gdtINCAPACIDADES. This table's worker
            ' and date columns are CLAVE_TRABAJADOR and FECHA, not the absence tables' names.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date


            If CONCEPTOS("DINCAP").Capturado = True Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
                Exit Function
            End If

            ' The window choice follows TipoCorteIncapacidades, not the absence setting.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FECHAINI = PERIODO.FechaCorteInicial
                    FECHAFIN = PERIODO.FechaCorteFinal
                Else
                    FECHAINI = PERIODO.FechaInicial
                    FECHAFIN = PERIODO.FechaFinal
                End If

                ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
                If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                    FECHAINI = TRABAJADOR.FechaUltimoMov
                End If

                Dim FILTRO As String

                FILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>=#" & Format(FECHAINI, "MM/dd/yyyy") & "# and FECHA<=#" & Format(FECHAFIN, "MM/dd/yyyy") & "#) and (tipo ='I')"
                Dim RR() As DataRow = MOD_TABLAS.gdtINCAPACIDADES.Select(FILTRO)
                I = RR.Length

                ' Unlike the other caps, this one triggers at 6 and raises the count to 7: 5 rows
                ' stay 5, 6 rows become 7, and 9 rows become 7.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I >= 6 Then
                    I = 7
                End If

                CONCEPTOS("DINCAP").Cap1 = I
                CONCEPTOS("DINCAP").Total = I
            End If

        Catch EX As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dias de incapacidad por maternidad
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************
        'Variable:  DIASM
        'Concepto:  Dias de incapacidad por maternidad
        'Formula:   CONCEPTOS("DIASM").Cap1
        '***********************************************************
        Try
            ' Same flow as the general incapacity count, but it counts type 'M' rows and uses the
            ' standard cap.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date


            If CONCEPTOS("DIASM").Capturado = True Then
                CONCEPTOS("DIASM").Total = CONCEPTOS("DIASM").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FECHAINI = PERIODO.FechaCorteInicial
                    FECHAFIN = PERIODO.FechaCorteFinal
                Else
                    FECHAINI = PERIODO.FechaInicial
                    FECHAFIN = PERIODO.FechaFinal
                End If

                ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
                If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                    FECHAINI = TRABAJADOR.FechaUltimoMov
                End If


                Dim FILTRO As String

                FILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>=#" & Format(FECHAINI, "MM/dd/yyyy") & "# and FECHA<=#" & Format(FECHAFIN, "MM/dd/yyyy") & "#) and (tipo ='M')"
                Dim RR() As DataRow = MOD_TABLAS.gdtINCAPACIDADES.Select(FILTRO)
                I = RR.Length

                ' Caps at 6 only when the count exceeds 6, so exactly 6 stays 6, unlike the DINCAP
                ' rule.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                    I = 6
                End If

                CONCEPTOS("DIASM").Cap1 = I
                CONCEPTOS("DIASM").Total = I
            End If

        Catch EX As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dias de incapacidad por riesgo de trabajo
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************
        'Variable:  DIAST
        'Concepto:  Dias de incapacidad por riesgo de trabajo
        'Formula:   CONCEPTOS("DIAST").Cap1
        '***********************************************************
        Try
            ' Same flow as the maternity count, but for type 'T' rows in gdtINCAPACIDADES.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date


            If CONCEPTOS("DIAST").Capturado = True Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FECHAINI = PERIODO.FechaCorteInicial
                    FECHAFIN = PERIODO.FechaCorteFinal
                Else
                    FECHAINI = PERIODO.FechaInicial
                    FECHAFIN = PERIODO.FechaFinal
                End If

                ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
                If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                    FECHAINI = TRABAJADOR.FechaUltimoMov
                End If

                Dim FILTRO As String

                ' Only the type code differs from the other incapacity filters, so a new
                ' incapacity type needs its own function with its own code.
                FILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>=#" & Format(FECHAINI, "MM/dd/yyyy") & "# and FECHA<=#" & Format(FECHAFIN, "MM/dd/yyyy") & "#) and (tipo ='T')"
                Dim RR() As DataRow = MOD_TABLAS.gdtINCAPACIDADES.Select(FILTRO)
                I = RR.Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                    I = 6
                End If

                CONCEPTOS("DIAST").Cap1 = I
                CONCEPTOS("DIAST").Total = I
            End If

        Catch EX As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dias de ausentismo por permiso solidario
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************
        'Variable:  DIASO
        'Concepto:  Dias de ausentismo por permiso solidario
        'Formula:   CONCEPTOS("DIASO").Cap1
        '***********************************************************
        Try
            ' Counts type 'O' rows in gdtFALTAS, with the PagoVigencia gate and the cap of 6 for
            ' payroll type "1". It feeds DAUS.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date

            If CONCEPTOS("DIASO").Capturado = True Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHAINI = PERIODO.FechaCorteInicial
                    FECHAFIN = PERIODO.FechaCorteFinal
                Else
                    FECHAINI = PERIODO.FechaInicial
                    FECHAFIN = PERIODO.FechaFinal
                End If

                ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
                If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                    FECHAINI = TRABAJADOR.FechaUltimoMov
                End If
                Dim FILTRO As String
                ' The inclusive window and the per-row counting work the same way as for DIASF.
                FILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(FECHAINI, "MM/dd/yyyy") & "# and fha194<=#" & Format(FECHAFIN, "MM/dd/yyyy") & "#) and (tipo ='O')"
                Dim RR() As DataRow = MOD_TABLAS.gdtFALTAS.Select(FILTRO)
                I = RR.Length
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                    I = 6
                End If
                CONCEPTOS("DIASO").Cap1 = I
                CONCEPTOS("DIASO").Total = I
            End If

        Catch EX As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'P' rows in gdtFALTAS as unpaid-leave days. Like the other gdtFALTAS counts, it
    ''' is one of the five terms DAUS adds.
    ''' </summary>
    Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************
        'Variable:  DIASP
        'Concepto:  Dias de ausentismo por permiso sin sueldo
        'Formula:   CONCEPTOS("DIASP").Cap1
        '***********************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date

            If CONCEPTOS("DIASP").Capturado = True Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHAINI = PERIODO.FechaCorteInicial
                    FECHAFIN = PERIODO.FechaCorteFinal
                Else
                    FECHAINI = PERIODO.FechaInicial
                    FECHAFIN = PERIODO.FechaFinal
                End If

                ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
                If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                    FECHAINI = TRABAJADOR.FechaUltimoMov
                End If
                Dim FILTRO As String
                ' A row whose tipo differs from every code used here ('F', 'O', 'P', 'R', 'S') is
                ' counted by none of these functions.
                FILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(FECHAINI, "MM/dd/yyyy") & "# and fha194<=#" & Format(FECHAFIN, "MM/dd/yyyy") & "#) and (tipo ='P')"
                Dim RR() As DataRow = MOD_TABLAS.gdtFALTAS.Select(FILTRO)
                I = RR.Length
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                    I = 6
                End If

                CONCEPTOS("DIASP").Cap1 = I
                CONCEPTOS("DIASP").Total = I
            End If

        Catch EX As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dias de retardos 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************
        'Variable:  DIASR
        'Concepto:  Dias de retardos
        'Formula:   CONCEPTOS("DIASR").Cap1
        '***********************************************************
        Try
            ' Counts type 'R' rows in gdtFALTAS as late days. Each late row adds one day to DIASR,
            ' and DIASR is added into DAUS just like a full absence.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date

            If CONCEPTOS("DIASR").Capturado = True Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHAINI = PERIODO.FechaCorteInicial
                    FECHAFIN = PERIODO.FechaCorteFinal
                Else
                    FECHAINI = PERIODO.FechaInicial
                    FECHAFIN = PERIODO.FechaFinal
                End If

                ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
                If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                    FECHAINI = TRABAJADOR.FechaUltimoMov
                End If
                Dim FILTRO As String
                ' The filter matches only the trimmed worker key, so keys stored with other
                ' padding in cve146 do not match.
                FILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(FECHAINI, "MM/dd/yyyy") & "# and fha194<=#" & Format(FECHAFIN, "MM/dd/yyyy") & "#) and (tipo ='R')"
                Dim RR() As DataRow = MOD_TABLAS.gdtFALTAS.Select(FILTRO)
                I = RR.Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                    I = 6
                End If

                CONCEPTOS("DIASR").Cap1 = I
                CONCEPTOS("DIASR").Total = I
            End If

        Catch EX As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dias de ausentismo por suspenciones
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************
        'Variable:  DIASS
        'Concepto:  Dias de ausentismo por suspenciones
        'Formula:   CONCEPTOS("DIASS").Cap1
        '***********************************************************
        Try
            ' Counts type 'S' rows in gdtFALTAS as suspension days, with the same gate, window and
            ' cap as the other fault counts.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date

            If CONCEPTOS("DIASS").Capturado = True Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHAINI = PERIODO.FechaCorteInicial
                    FECHAFIN = PERIODO.FechaCorteFinal
                Else
                    FECHAINI = PERIODO.FechaInicial
                    FECHAFIN = PERIODO.FechaFinal
                End If

                ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
                If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                    FECHAINI = TRABAJADOR.FechaUltimoMov
                End If
                Dim FILTRO As String
                ' The type code must match the stored tipo value exactly as written for a row to
                ' be counted.
                FILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(FECHAINI, "MM/dd/yyyy") & "# and fha194<=#" & Format(FECHAFIN, "MM/dd/yyyy") & "#) and (tipo ='S')"
                Dim RR() As DataRow = MOD_TABLAS.gdtFALTAS.Select(FILTRO)

                I = RR.Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then
                    I = 6
                End If

                CONCEPTOS("DIASS").Cap1 = I
                CONCEPTOS("DIASS").Total = I
            End If

        Catch EX As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dias de ausentismo 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************
        ' Variable DAUS 
        ' Concepto Dias de ausentismo 
        ' Formula: CONCEPTOS("DAUS").Cap1
        '***********************************************************

        Try
            ' Totals the five fault-table counts into DAUS. It has no Capturado check, so any
            ' captured DAUS value is overwritten whenever PagoVigencia is "NO". Paternity and
            ' incapacity days are not included.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim I As Integer = 0
            Dim FECHAINI As Date
            Dim FECHAFIN As Date

            ' When PagoVigencia is not "NO", DAUS is left untouched, matching the component
            ' functions, which also skip their counts then.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHAINI = PERIODO.FechaCorteInicial
                    FECHAFIN = PERIODO.FechaCorteFinal
                Else
                    FECHAINI = PERIODO.FechaInicial
                    FECHAFIN = PERIODO.FechaFinal
                End If


                ' VALIDACION DE LA FECHA DE BAJA UNICAMENTE
                If TRABAJADOR.FechaUltimoMov >= FECHAINI And TRABAJADOR.FechaUltimoMov <= FECHAFIN Then
                    ' The window computed here does not enter the sums below; DAUS depends only on
                    ' the already-stored component values.
                    FECHAINI = TRABAJADOR.FechaUltimoMov
                End If

                ' The sum is not capped again, so with payroll type "1" each term is at most 6 and
                ' DAUS can reach 30. Example: DIASF 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give
                ' 6.
                CONCEPTOS("DAUS").Cap1 = (CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1)
                ' Totals are summed separately from Cap1. They agree because every component
                ' either sets both to the same count or copies Cap1 into Total when captured.
                CONCEPTOS("DAUS").Total = (CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total)


            End If

        Catch EX As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & EX.Message)
        End Try
    End Function

#End Region

End Class
