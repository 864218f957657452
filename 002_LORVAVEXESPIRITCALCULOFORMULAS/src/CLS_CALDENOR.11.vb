' Counts, for one worker and one pay period, the days of each absence or incapacity type, and
' stores each count in the matching entry of the concepts collection. Every counter follows the
' same path. A captured value wins, otherwise the counter picks a date window, filters one of the
' global tables (`gdtFALTAS`, `gdtAUSENTISMOSc` or `gdtINCAPACIDADES`) by worker key, date range
' and type, and counts the matching rows. `c_DAUS_DiasDeAusentismos` adds up five of these counts,
' so it must run after `c_DIASF`, `c_DIASO`, `c_DIASP`, `c_DIASR` and `c_DIASS`. Results go into
' the collection and the function values are never assigned. Errors are shown in a message box
' instead of being raised.
Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO

    ''' <param name="mTRABAJADOR">Trabajdor a procesar.</param>
    ''' <param name="mPERIODO">Periodo de calculo de conceptos.</param>
    ''' <param name="mCONCEPTOS">Conceptos a calcular.</param>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts the unjustified absence days (type `'F'` in `gdtFALTAS`) for the worker, and
        ' writes the count to both `Cap1` and `Total` of the `"DIASF"` concept.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                ' Both statements sit in the single-line `If`, so the function exits only for a
                ' captured concept. A manually entered `Cap1` then becomes the `Total`, and the
                ' table is never queried.
                If conceptos("DIASF").Capturado Then conceptos("DIASF").Total = conceptos("DIASF").Cap1 : Exit Function
                ' Nothing is computed unless `PagoVigencia` is exactly `"NO"`. In that case the
                ' concept keeps whatever values it already held.
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                ' A `TipoCorteAusentismo` of `"A"` counts over the period's cut-off dates. Any
                ' other value counts over its regular start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                ' Starts the window at the worker's last movement when that date falls inside it.
                ' For a window of 01/03 to 15/03 with `FechaUltimoMov` 10/03, only the days 10/03
                ' through 15/03 are counted. A movement on 20/02 leaves the start at 01/03.
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                ' Both date bounds are inclusive. The worker key is trimmed so that it matches the
                ' stored `cve146` value.
                flt = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='F')"
                Drx = gdtFALTAS.Select(flt)
                ' Each matching row counts as one day, so two rows on the same date count as two.
                Total = Drx.Length
                ' Caps the count at 6 for payroll type `"1"`. For example, 8 matching rows become
                ' 6, while 4 rows stay 4. Other payroll types keep the raw count.
                If (.ClaveTipoNomina.Trim = "1") And (Total > 6) Then Total = 6

                ' Writes `Cap1` as well as `Total`, so later readers of `Cap1`, such as the `DAUS`
                ' sum, see the computed count.
                conceptos("DIASF").Cap1 = Total
                conceptos("DIASF").Total = Total
            End With
        Catch ex As Exception
            ' Only shows the message and then returns. Any values written to the concept before
            ' the failure stay as they are.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts paternity leave days (type `'PP'`), in the same way as `DIASF` with three
    ''' differences. It runs whatever the value of `PagoVigencia`, it reads `gdtAUSENTISMOSc`
    ''' instead of `gdtFALTAS`, and it applies no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                ' A captured value is copied to `Total` and nothing is recalculated.
                If conceptos("DPXP").Capturado Then conceptos("DPXP").Total = conceptos("DPXP").Cap1 : Exit Function
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                flt = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='PP')"
                Drx = gdtAUSENTISMOSc.Select(flt)
                ' The raw row count is stored without any payroll-type cap.
                Total = Drx.Length

                conceptos("DPXP").Cap1 = Total
                conceptos("DPXP").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts general-illness incapacity days, meaning rows of type `'I'` with classification `'E'`
    ''' in `gdtINCAPACIDADES`. That table is filtered on the columns `CLAVE_TRABAJADOR` and `FECHA`
    ''' instead of `cve146` and `fha194`.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                If conceptos("DINCAP").Capturado Then conceptos("DINCAP").Total = conceptos("DINCAP").Cap1 : Exit Function
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                ' Incapacity counters take their window from `TipoCorteIncapacidades`, which is
                ' separate from the absence setting. The two families can therefore count over
                ' different date ranges.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                flt = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(Fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                Drx = gdtINCAPACIDADES.Select(flt)
                Total = Drx.Length
                ' Applies the same 6-day cap for payroll type `"1"` as the absence counters.
                If (.ClaveTipoNomina.Trim = "1") And (Total > 6) Then Total = 6

                conceptos("DINCAP").Cap1 = Total
                conceptos("DINCAP").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts maternity incapacity days with the same logic as `DINCAP`, but selects classification
    ''' `'M'`.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                If conceptos("DIASM").Capturado Then conceptos("DIASM").Total = conceptos("DIASM").Cap1 : Exit Function
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                ' Moves the start date forward to `FechaUltimoMov` only when that date lies within
                ' the chosen window.
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                flt = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(Fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                Drx = gdtINCAPACIDADES.Select(flt)
                Total = Drx.Length
                If (.ClaveTipoNomina.Trim = "1") And (Total > 6) Then Total = 6

                conceptos("DIASM").Cap1 = Total
                conceptos("DIASM").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts work-risk incapacity days with the same logic as `DINCAP`, but selects classification
    ''' `'T'`.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                If conceptos("DIAST").Capturado Then conceptos("DIAST").Total = conceptos("DIAST").Cap1 : Exit Function
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                flt = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(Fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                Drx = gdtINCAPACIDADES.Select(flt)
                Total = Drx.Length
                ' For payroll type `"1"`, counts above 6 are reduced to 6.
                If (.ClaveTipoNomina.Trim = "1") And (Total > 6) Then Total = 6

                conceptos("DIAST").Cap1 = Total
                conceptos("DIAST").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts type `'O'` rows from `gdtFALTAS` into `"DIASO"`. This is one of the five concepts
    ''' summed by `DAUS`.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                If conceptos("DIASO").Capturado Then conceptos("DIASO").Total = conceptos("DIASO").Cap1 : Exit Function
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                flt = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='O')"
                Drx = gdtFALTAS.Select(flt)
                Total = Drx.Length
                ' Caps the count at 6 for payroll type `"1"`, like the other `gdtFALTAS` counters.
                If (.ClaveTipoNomina.Trim = "1") And (Total > 6) Then Total = 6

                conceptos("DIASO").Cap1 = Total
                conceptos("DIASO").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajdor a procesar.</param>
    ''' <param name="mPERIODO">Periodo de calculo de conceptos.</param>
    ''' <param name="mCONCEPTOS">Conceptos a calcular.</param>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts type `'P'` rows from `gdtFALTAS` into `"DIASP"`. This is another input to the
        ' `DAUS` total.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                If conceptos("DIASP").Capturado Then conceptos("DIASP").Total = conceptos("DIASP").Cap1 : Exit Function
                ' When `PagoVigencia` is not `"NO"`, the concept is left as it was, unless it was
                ' captured, which the previous line already handled.
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                flt = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='P')"
                Drx = gdtFALTAS.Select(flt)
                Total = Drx.Length
                If (.ClaveTipoNomina.Trim = "1") And (Total > 6) Then Total = 6

                conceptos("DIASP").Cap1 = Total
                conceptos("DIASP").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <param name="mTRABAJADOR">Trabajdor a procesar.</param>
    ''' <param name="mPERIODO">Periodo de calculo de conceptos.</param>
    ''' <param name="mCONCEPTOS">Conceptos a calcular.</param>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts type `'R'` rows from `gdtFALTAS` into `"DIASR"`, and this count is also summed by
        ' `DAUS`.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                If conceptos("DIASR").Capturado Then conceptos("DIASR").Total = conceptos("DIASR").Cap1 : Exit Function
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                flt = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='R')"
                Drx = gdtFALTAS.Select(flt)
                Total = Drx.Length
                ' Payroll type `"1"` limits the count to 6.
                If (.ClaveTipoNomina.Trim = "1") And (Total > 6) Then Total = 6

                conceptos("DIASR").Cap1 = Total
                conceptos("DIASR").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts type `'S'` rows from `gdtFALTAS` into `"DIASS"`, which is the last of the five `DAUS`
    ''' inputs.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                If conceptos("DIASS").Capturado Then conceptos("DIASS").Total = conceptos("DIASS").Cap1 : Exit Function
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                flt = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='S')"
                Drx = gdtFALTAS.Select(flt)
                Total = Drx.Length
                ' Same 6-day cap for payroll type `"1"`.
                If (.ClaveTipoNomina.Trim = "1") And (Total > 6) Then Total = 6

                conceptos("DIASS").Cap1 = Total
                conceptos("DIASS").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds the `"DAUS"` total from five concepts already stored in the collection, not from any
    ''' table. It must therefore be called after the five counters that fill `DIASF`, `DIASO`,
    ''' `DIASP`, `DIASR` and `DIASS`.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                ' This counter has no captured-value check, so `DAUS` is always recomputed
                ' whenever `PagoVigencia` is `"NO"`.
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov
                ' `Cap1` and `Total` are summed separately. A captured input adds its entered
                ' `Cap1` here even when its `Total` came from the same value.
                conceptos("DAUS").Cap1 = conceptos("DIASF").Cap1 + conceptos("DIASO").Cap1 + conceptos("DIASP").Cap1 + conceptos("DIASR").Cap1 + conceptos("DIASS").Cap1
                ' A captured input adds a `Total` equal to its `Cap1`, while a computed input adds
                ' its capped count. For example, `F`=2, `O`=0, `P`=1, `R`=3 and `S`=0 give 6.
                conceptos("DAUS").Total = conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts paid leave days (type `'C'` in `gdtAUSENTISMOSc`). This concept is not part of the
    ''' `DAUS` sum.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer
        Dim Fi As Date
        Dim Ff As Date
        Dim Drx() As DataRow
        Dim flt As String

        Try
            ' ASIGNA VARIABLES LOACALES.
            With mTRABAJADOR
                conceptos = mCONCEPTOS
                Total = 0

                ' A captured value is promoted to `Total` and the function stops.
                If conceptos("DIASC").Capturado Then conceptos("DIASC").Total = conceptos("DIASC").Cap1 : Exit Function
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fi = mPERIODO.FechaCorteInicial
                    Ff = mPERIODO.FechaCorteFinal
                Else
                    Fi = mPERIODO.FechaInicial
                    Ff = mPERIODO.FechaFinal
                End If
                If (.FechaUltimoMov >= Fi) And (.FechaUltimoMov <= Ff) Then Fi = .FechaUltimoMov

                flt = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(Fi, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") & "') and (tipo ='C')"
                Drx = gdtAUSENTISMOSc.Select(flt)
                ' The count has no 6-day cap for any payroll type.
                Total = Drx.Length

                ' Only `Total` is written here, so a non-captured `"DIASC"` keeps whatever `Cap1`
                ' it had before.
                conceptos("DIASC").Total = Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

End Class
