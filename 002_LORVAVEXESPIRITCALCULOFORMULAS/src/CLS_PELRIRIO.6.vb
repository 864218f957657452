' Calculates payroll concept totals for one worker and one period, writing the results into the
' shared concept collection, which is keyed by concept code. Each method first checks whether a
' value was captured by hand (Capturado true), and if so copies Cap1 into Total. Otherwise it
' derives the total: concepts 84 to 86 only copy captured amounts; 51B and 51C compute a tax
' amount through CLS_IMPUESTOS; and the day methods count rows of global DataTables that fall
' inside a date window. c_DAUS_DiasDeAusentismos sums five day concepts, so it must run after
' DIASF, DIASO, DIASP, DIASR and DIASS have been filled. Each method catches its own exceptions
' and shows them in a message box rather than passing them to the caller.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports MINETRA_APP
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.NOMINA.CONSTANTES
Imports LORVAVEX.NOMINA.FORMULARIOS
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.RENÉ
Imports LORVAVEX.ESPIRIT.RENe


Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' When concept 84 was captured, its Total becomes the captured Cap1; when it was not, Total
    ''' keeps whatever value it already had. There is no Return, so the caller receives Nothing as
    ''' the untyped result.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '------------------------------------------------------------------------------------------------
                If .Item("84").Capturado = True Then .Item("84").Total = .Item("84").Cap1
            End With

        Catch ex As Exception
            ' The method name is placed before the exception text so the message box shows which
            ' concept failed during a payroll run.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule as concept 84, applied to concept 85: nothing is computed when no
    ''' value was captured.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '------------------------------------------------------------------------------------------------
                If .Item("85").Capturado = True Then .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule, applied to concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '------------------------------------------------------------------------------------------------
                If .Item("86").Capturado = True Then .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills concept 51B with a tax amount for the totals of 08A, 31 and 31A, counting only those
    ''' whose Reglamento is 86. For each such concept, its gross is spread to a monthly share. The
    ''' tax is then recomputed on monthly salary plus that share. The extra tax divided by the share
    ''' gives a rate, and that rate is applied to the whole gross. 08A's part goes to Neto, the
    ''' parts for 31 and 31A accumulate in isptTRAB, and their sum becomes the total.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim BaseCalc As Double
        Dim Ingreso As Double
        Dim Bruto As Double
        Dim Neto As Double
        Dim tmpTaza As Double
        Dim tmpTasa As Double
        Dim DifISPT As Double
        Dim tasaEx As Double
        Dim ISPT As Double
        Dim isptTRAB As Double

        ' Monthly salary base for this method, built from a fixed 30 days whatever the real length
        ' of the month.
        Dim SueldoDiarioMes As Double
        ' CalculoISPT keeps the tax on salary alone as the baseline, and IsptTemp is reused for
        ' each concept's salary-plus-share base, so its ISPT is overwritten on every call.
        Dim CalculoISPT As New CLS_IMPUESTOS
        Dim IsptTrabajo As New CLS_IMPUESTOS
        Dim IsptTemp As New CLS_IMPUESTOS
        Dim Dias As Integer

        Try

            With mCONCEPTOS


                ''==========================================================================================================================================
                '            'Calculo de ISPT utilizando el reglamento 113...
                Dias = DateTime.DaysInMonth(VB.Year(mPERIODO.FechaInicial), VB.Month(mPERIODO.FechaInicial))
                SueldoDiarioMes = mTRABAJADOR.SueldoDiario * 30

                ' Both accumulators start at zero so that a concept whose Reglamento is not 86
                ' adds nothing to the final sum.
                Neto = 0 : isptTRAB = 0
                ' The baseline is computed once, before any branch, because each of the three
                ' branches below subtracts the same CalculoISPT.ISPT.
                CalculoISPT.CalculoReglamento113SinSubsEmp_(SueldoDiarioMes)

                ' A captured 51B takes priority, and none of the three concept contributions are
                ' computed.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    ' Only 08A with Reglamento 86 contributes; with any other value Neto stays 0.
                    If .Item("08A").Reglamento = 86 Then
                        Bruto = .Item("08A").Total
                        ' The gross is turned into a daily amount over 365 days and then scaled to
                        ' 30.4 days. For example, a Bruto of 3650 gives 3650 / 365 * 30.4 = 304.
                        Ingreso = Bruto / 365 * 30.4
                        BaseCalc = SueldoDiarioMes + Ingreso
                        IsptTemp.CalculoReglamento113SinSubsEmp_(BaseCalc)
                        ' The difference isolates the tax caused only by adding Ingreso to the
                        ' salary base. If that difference is 30.4 on an Ingreso of 304, the rate
                        ' is 0.1, and a Bruto of 3650 yields 365.
                        DifISPT = IsptTemp.ISPT - CalculoISPT.ISPT 'Calculado cin sueldos mensuales

                        'Calcular el ISPTn
                        If Not Ingreso = 0 Then
                            'Calculo de la Tasa
                            tmpTaza = DifISPT / Ingreso
                            'calculo de ISPT sobre el bruto
                            Neto = Bruto * tmpTaza
                        Else
                            ' With no income the rate division is skipped entirely. A Double
                            ' division by zero would give NaN or infinity instead of an error.
                            Neto = 0
                        End If
                    Else
                        ' 08A under another Reglamento contributes nothing to 51B.
                        Neto = 0
                    End If 'If .Item("08A").Reglamento = 86 Then

                    ' Only 31 with Reglamento 86 contributes, and its gross is net of EX31. For
                    ' example, a 31 total of 5000 with an EX31 of 1500 taxes 3500.
                    If .Item("31").Reglamento = 86 Then
                        Bruto = .Item("31").Total - .Item("EX31").Total

                        ' Same 365-day to 30.4-day scaling as for 08A, applied to the amount left
                        ' after EX31 is subtracted.
                        Ingreso = Bruto / 365 * 30.4
                        BaseCalc = SueldoDiarioMes + Ingreso
                        IsptTemp.CalculoReglamento113SinSubsEmp_(BaseCalc)
                        ' IsptTemp is recalculated here with 31's base, replacing the value left
                        ' by the 08A branch.
                        DifISPT = IsptTemp.ISPT - CalculoISPT.ISPT 'Calculado cin sueldos mensuales

                        'Calcular el ISPTn
                        If Not Ingreso = 0 Then
                            'Calculo de la Tasa
                            tmpTaza = DifISPT / Ingreso
                            'calculo de ISPT sobre el bruto
                            isptTRAB += Bruto * tmpTaza
                        Else
                            ' Zero income leaves the running sum unchanged and skips the division.
                            isptTRAB = isptTRAB + 0
                        End If
                    Else
                        ' 31 under another Reglamento leaves isptTRAB as it was.
                        isptTRAB = isptTRAB + 0
                    End If 'If .Item("31").Reglamento = 86 Then

                    ' 31A uses its full total, with no exempt amount subtracted, unlike 31.
                    If .Item("31A").Reglamento = 86 Then
                        Bruto = .Item("31A").Total

                        Ingreso = Bruto / 365 * 30.4
                        BaseCalc = SueldoDiarioMes + Ingreso
                        IsptTemp.CalculoReglamento113SinSubsEmp_(BaseCalc)
                        ' The baseline from CalculoISPT is still the tax on monthly salary alone,
                        ' so each concept's difference is measured independently rather than on
                        ' top of the others.
                        DifISPT = IsptTemp.ISPT - CalculoISPT.ISPT 'Calculado cin sueldos mensuales

                        'Calcular el ISPTn
                        If Not Ingreso = 0 Then
                            'Calculo de la Tasa
                            tmpTaza = DifISPT / Ingreso
                            'calculo de ISPT sobre el bruto
                            isptTRAB += Bruto * tmpTaza
                        Else
                            ' Zero income adds nothing for 31A.
                            isptTRAB = isptTRAB + 0
                        End If
                    Else
                        ' 31A under another Reglamento adds nothing.
                        isptTRAB = isptTRAB + 0
                    End If 'If .Item("31A").Reglamento = 86 Then
                    '"""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""

                    .Item("51B").Total = isptTRAB + Neto
                    ' Any negative combined amount is floored at zero before it is kept as the 51B
                    ' total.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If 'If .Item("51B").Capturado = True Then
            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
        ' The result is carried in the concept collection, so the function value itself is always
        ' Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills concept 51C by turning the tax on a month of daily salary into an effective rate, then
    ''' applying that rate to the PGR3 total. For example, a daily salary of 100 in a 28-day month
    ''' gives Sueldo 2800. If the calculated ISPT is 280, Tasa is 0.1, and a PGR3 of 5000 gives a
    ''' 51C of 500.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Dias is the real number of days in the month of the period's start date, so the salary
        ' base changes from 28 to 31 days depending on the month.
        Dim Dias As Integer
        Dim Sueldo As Double
        Dim Bruto As Double
        Dim Tasa As Double = 0
        Dim ISPT As Double
        Dim Calculo As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS.Item("51C")
                ' A captured value replaces the whole rate calculation.
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    '''''Calcula Impuesto con el Sueldo Diario ###############


                    Dias = DateTime.DaysInMonth(VB.Year(mPERIODO.FechaInicial), VB.Month(mPERIODO.FechaInicial))

                    ' With a daily salary of zero, Sueldo is zero and the rate division yields NaN
                    ' or infinity rather than raising an error.
                    Sueldo = mTRABAJADOR.SueldoDiario * Dias
                    ' This uses CalculoReglamento113_, not the SinSubsEmp_ variant called by the
                    ' 51B method, so the two methods can derive different tax amounts for the same
                    ' base.
                    Calculo.CalculoReglamento113_(Sueldo)
                    Tasa = Calculo.ISPT / Sueldo


                    '''''Ahora obtiene el Bruto del mes y calcula el impuesto.
                    Bruto = mCONCEPTOS.Item("PGR3").Total
                    ' The rate comes from salary alone but is applied to the month's gross taken
                    ' from PGR3, so PGR3 must already be totalled before this runs.
                    ISPT = Bruto * Tasa

                    .Total = ISPT
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
        ' Results live in the 51C concept, and the function returns Nothing.
        Return Nothing
    End Function


    ''' <summary>
    ''' Counts unjustified-absence days ('F' rows in gdtFALTAS) for the worker inside the absence
    ''' window and stores the count in both Cap1 and Total of DIASF. Each matching row counts as one
    ''' day, so two rows on the same date count twice.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        ' Select returns the matching rows as an array, and only its length is
                        ' used.
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' A captured DIASF overrides the count, and the count is not run at all.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' Counting happens only when PagoVigencia is exactly "NO"; any other
                            ' value leaves DIASF untouched unless it was captured.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' "A" selects the period's cut-off dates as the window; any other
                                ' setting uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Inicial = mPERIODO.FechaCorteInicial
                                    Final = mPERIODO.FechaCorteFinal
                                Else
                                    Inicial = mPERIODO.FechaInicial
                                    Final = mPERIODO.FechaFinal
                                End If

                                ' A last movement inside the window moves its start forward. For
                                ' example, with a window from the 1st to the 15th and a movement
                                ' on the 10th, only rows from the 10th to the 15th count.
                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov

                                ' Single quotes in the worker key are doubled so that the key
                                ' cannot close the quoted literal in the Select filter expression;
                                ' the bounds are sent as dd/MM/yyyy text.
                                Sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Final, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='F')"

                                ' An empty result gives a length of 0, so a worker with no rows
                                ' gets 0 days rather than an error.
                                Reader = gdtFALTAS.Select(Sql)
                                Suma = Reader.Length

                                '###############################################################################################################
                                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Suma > 6 Then Suma = 6

                                ' Cap1 is set along with Total because c_DAUS_DiasDeAusentismos
                                ' sums the Cap1 values as well as the Total values. For payroll
                                ' type "1", the count has already been capped, so 8 matching rows
                                ' become 6.
                                mCONCEPTOS.Item("DIASF").Cap1 = Suma
                                mCONCEPTOS.Item("DIASF").Total = Suma
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Counts paternity-leave days ('PP' rows in gdtAUSENTISMOSc) in the absence window. Unlike the
    ''' other day counters, it runs whatever the PagoVigencia setting is and applies no cap of 6.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' A captured DPXP value is copied into its total, and the count is
                        ' skipped.
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The window follows the absence cut-off setting, the same one used
                            ' for DIASF.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicial = mPERIODO.FechaCorteInicial
                                Final = mPERIODO.FechaCorteFinal
                            Else
                                Inicial = mPERIODO.FechaInicial
                                Final = mPERIODO.FechaFinal
                            End If

                            ' The start moves up to the last movement date when that date falls
                            ' inside the window.
                            If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov

                            ' The filter uses the same column names as gdtFALTAS but reads the
                            ' separate gdtAUSENTISMOSc table.
                            Sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                  "(fha194>='" & Format(Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Final, "dd/MM/yyyy") & "') and " &
                                  "(tipo ='PP')"

                            ' Every matching row counts as one day.
                            Reader = gdtAUSENTISMOSc.Select(Sql)
                            Suma = Reader.Length

                            '###############################################################################################################
                            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                            mCONCEPTOS.Item("DPXP").Cap1 = Suma
                            ' Both fields hold the uncapped row count.
                            mCONCEPTOS.Item("DPXP").Total = Suma
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Counts general-illness incapacity days in gdtINCAPACIDADES ('I' rows with classification
    ''' 'E'). This table uses the columns CLAVE_TRABAJADOR and FECHA instead of cve146 and fha194,
    ''' and its window follows TipoCorteIncapacidades rather than the absence setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' A captured DINCAP skips the table lookup.
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' As with the absence counters, nothing is counted unless PagoVigencia
                            ' is "NO".
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' Incapacities have their own cut-off setting, so their window can
                                ' differ from the one used for absences in the same period.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    Inicial = mPERIODO.FechaCorteInicial
                                    Final = mPERIODO.FechaCorteFinal
                                Else
                                    Inicial = mPERIODO.FechaInicial
                                    Final = mPERIODO.FechaFinal
                                End If

                                ' The window starts at the last movement date when it lies between
                                ' the window's start and end dates.
                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov

                                ' Both the type and the classification must match, so maternity
                                ' and work-risk incapacities in the same table are not counted
                                ' here.
                                Sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(FECHA>='" & Format(Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(Final, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='I') and " & _
                                      "(clasificacion = 'E')"

                                ' The row count becomes the day count, capped below at 6 for
                                ' payroll type "1".
                                Reader = gdtINCAPACIDADES.Select(Sql)
                                Suma = Reader.Length

                                '###############################################################################################################
                                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Suma > 6 Then Suma = 6

                                ' Cap1 and Total both receive the possibly capped count.
                                mCONCEPTOS.Item("DINCAP").Cap1 = Suma
                                mCONCEPTOS.Item("DINCAP").Total = Suma
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same incapacity count as DINCAP, but for classification 'M', and stored in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' A captured DIASM replaces the count.
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' Uses the incapacity cut-off setting, like DINCAP.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    Inicial = mPERIODO.FechaCorteInicial
                                    Final = mPERIODO.FechaCorteFinal
                                Else
                                    Inicial = mPERIODO.FechaInicial
                                    Final = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov

                                ' Only classification 'M' rows of type 'I' are selected.
                                Sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                      "(FECHA>='" & Format(Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(Final, "dd/MM/yyyy") & "') and " &
                                      "(tipo ='I') and " &
                                      "(clasificacion = 'M')"

                                Reader = gdtINCAPACIDADES.Select(Sql)
                                Suma = Reader.Length

                                '###############################################################################################################
                                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Suma > 6 Then Suma = 6

                                ' The stored count is already limited to 6 for payroll type "1".
                                mCONCEPTOS.Item("DIASM").Cap1 = Suma
                                mCONCEPTOS.Item("DIASM").Total = Suma
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same incapacity count, for classification 'T', and stored in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' A captured DIAST value takes priority over the count.
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    Inicial = mPERIODO.FechaCorteInicial
                                    Final = mPERIODO.FechaCorteFinal
                                Else
                                    Inicial = mPERIODO.FechaInicial
                                    Final = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov

                                ' Classification 'T' separates these rows from the 'E' and 'M'
                                ' rows in the same incapacity table.
                                Sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                      "(FECHA>='" & Format(Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(Final, "dd/MM/yyyy") & "') and " &
                                      "(tipo ='I') and " &
                                      "(clasificacion = 'T')"

                                Reader = gdtINCAPACIDADES.Select(Sql)
                                Suma = Reader.Length

                                '###############################################################################################################
                                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Suma > 6 Then Suma = 6

                                ' Cap1 and Total receive the same value.
                                mCONCEPTOS.Item("DIAST").Cap1 = Suma
                                mCONCEPTOS.Item("DIAST").Total = Suma
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Counts 'O' rows in gdtFALTAS using the same window, quoting and cap rules as DIASF, and
    ''' stores the count in DIASO, one of the five inputs summed by DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' A captured DIASO overrides the count.
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Inicial = mPERIODO.FechaCorteInicial
                                    Final = mPERIODO.FechaCorteFinal
                                Else
                                    Inicial = mPERIODO.FechaInicial
                                    Final = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov

                                ' The tipo value 'O' is the only part of the filter that differs
                                ' from the DIASF count.
                                Sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Final, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='O')"

                                Reader = gdtFALTAS.Select(Sql)
                                Suma = Reader.Length

                                '###############################################################################################################
                                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Suma > 6 Then Suma = 6

                                ' The count, capped at 6 for payroll type "1", feeds both of
                                ' DAUS's sums.
                                mCONCEPTOS.Item("DIASO").Cap1 = Suma
                                mCONCEPTOS.Item("DIASO").Total = Suma
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Counts 'P' rows in gdtFALTAS with the same rules as DIASF, and stores the count in DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' A captured DIASP is used as it is.
                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Inicial = mPERIODO.FechaCorteInicial
                                    Final = mPERIODO.FechaCorteFinal
                                Else
                                    Inicial = mPERIODO.FechaInicial
                                    Final = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov

                                ' Only rows whose tipo is 'P' are counted.
                                Sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Final, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='P')"

                                Reader = gdtFALTAS.Select(Sql)
                                Suma = Reader.Length

                                '###############################################################################################################
                                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Suma > 6 Then Suma = 6

                                ' Both fields are set so the DAUS Cap1 sum and Total sum stay
                                ' consistent.
                                mCONCEPTOS.Item("DIASP").Cap1 = Suma
                                mCONCEPTOS.Item("DIASP").Total = Suma
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Counts 'R' rows in gdtFALTAS with the same window and cap rules, and stores the count in
    ''' DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' A captured DIASR is kept instead of the counted value.
                        If mCONCEPTOS.Item("DIASR").Capturado = True Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Inicial = mPERIODO.FechaCorteInicial
                                    Final = mPERIODO.FechaCorteFinal
                                Else
                                    Inicial = mPERIODO.FechaInicial
                                    Final = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov

                                ' Only rows whose tipo is 'R' are counted.
                                Sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Final, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='R')"

                                Reader = gdtFALTAS.Select(Sql)
                                Suma = Reader.Length

                                '###############################################################################################################
                                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Suma > 6 Then Suma = 6

                                ' The capped count is written to both fields.
                                mCONCEPTOS.Item("DIASR").Cap1 = Suma
                                mCONCEPTOS.Item("DIASR").Total = Suma
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Counts 'S' rows in gdtFALTAS with the same rules, and stores the count in DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' A captured DIASS bypasses the count.
                        If mCONCEPTOS.Item("DIASS").Capturado = True Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Inicial = mPERIODO.FechaCorteInicial
                                    Final = mPERIODO.FechaCorteFinal
                                Else
                                    Inicial = mPERIODO.FechaInicial
                                    Final = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov

                                ' Only rows whose tipo is 'S' are counted.
                                Sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Final, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='S')"

                                Reader = gdtFALTAS.Select(Sql)
                                Suma = Reader.Length

                                '###############################################################################################################
                                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Suma > 6 Then Suma = 6

                                ' Both fields are set, so DAUS can sum this concept.
                                mCONCEPTOS.Item("DIASS").Cap1 = Suma
                                mCONCEPTOS.Item("DIASS").Total = Suma
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Totals the five gdtFALTAS day concepts into DAUS, reading the values already stored by the
    ''' DIASF, DIASO, DIASP, DIASR and DIASS methods, so those must run first. The cap of 6 applies
    ''' to each concept separately, so DAUS can go above 6, for example 6 + 6 = 12. No
    ''' captured-value check is made for DAUS itself.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                '------------------------------------------------------------------------------------------------
                With mCONCEPTOS
                    '------------------------------------------------------------------------------------------------
                    With mPERIODO
                        '------------------------------------------------------------------------------------------------
                        Dim Sql As String
                        Dim Reader As System.Data.DataRow()
                        Dim Suma As Integer = 0
                        Dim Inicial, Final As DateTime

                        ' DAUS is only recalculated when PagoVigencia is "NO"; otherwise it keeps
                        ' its previous values.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicial = mPERIODO.FechaCorteInicial
                                Final = mPERIODO.FechaCorteFinal
                            Else
                                Inicial = mPERIODO.FechaInicial
                                Final = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then Inicial = mTRABAJADOR.FechaUltimoMov


                            ' Cap1 and Total are summed separately from the matching fields of
                            ' each concept. For example, counts of 2, 0, 1, 3 and 0 give 6 in both
                            ' fields when no concept was captured.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' A captured source concept contributes its captured amount here,
                            ' because its Total was set from Cap1.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
        Return Nothing
    End Function


End Class
