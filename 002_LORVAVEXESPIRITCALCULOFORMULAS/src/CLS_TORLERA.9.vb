' Computes payroll concept values for one worker in one period: each function reads captured
' inputs (Cap1, Cap2, Capturado) from the concept collection and writes the resulting Total, and
' sometimes Cap1, back into it. The functions return no value, so callers only see their effect on
' mCONCEPTOS. Most deductions copy a captured amount into Total. A few derive amounts from the
' worker's daily salary, query a shared sobregiro source, round the net total for cash payments,
' or count rows of global absence and incapacity tables inside the period's date range. Any
' exception is shown in a message box and not rethrown, so changes made before the failing line
' stay in the collection.
Imports System.Data.SqlClient
Imports LORVAVEX.DATOS
Imports System.Security.Cryptography

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

#Region " FORMULAS TORLERA "
    ''' <summary>
    ''' Every simple deduction below follows this shape: when the concept was captured, its Total
    ''' becomes Cap1; when it was not, Total keeps whatever value it already had.
    ''' </summary>
    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With Capturado set and Cap1 = 350, Total becomes 350; nothing here resets Total
                ' to zero when Capturado is false.
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            ' The function name in the message identifies which formula failed, because no
            ' exception leaves this method.
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " + ex.Message)
        End Try
    End Function

    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " + ex.Message)
        End Try
    End Function

    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " + ex.Message)
        End Try
    End Function

    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " + ex.Message)
        End Try
    End Function

    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " + ex.Message)
        End Try
    End Function


    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept "77", the same key that d_77_HrsNoLaboradas_ computes differently, so that
    ''' concept's final Total comes from whichever of the two runs last.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("77").Capturado Then .Item("77").Total = .Item("77").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " + ex.Message)
        End Try
    End Function

    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keys can carry a letter suffix, such as "78A", and are looked up as distinct strings from
    ''' "78".
    ''' </summary>
    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " + ex.Message)
        End Try
    End Function

    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " + ex.Message)
        End Try
    End Function

    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " + ex.Message)
        End Try
    End Function


    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function

    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " + ex.Message)
        End Try
    End Function

    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " + ex.Message)
        End Try
    End Function

    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same copy rule, applied to key "84A", which is separate from "84".
    ''' </summary>
    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " + ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Key "69" sits outside the numeric order of its neighbours, but lookup is by key, so
    ''' placement in the class does not matter.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes concept "73", the same key as d_73_CUOTA_REPOSICION_EQ_, with the same Cap1-to-Total
    ''' rule, so running both yields the same Total.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + ex.Message)
        End Try
    End Function

    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Unlike the copy-only formulas, this one clears Total first, so an uncaptured
                    ' concept ends at 0 instead of keeping an earlier value.
                    .Item("77").Total = 0
                    If .Item("77").Capturado Then
                        ' Cap1 is read as hours at an eight-hour day: with SueldoDiario 400 and
                        ' Cap1 3, Total = 400 / 8 * 3 = 150.
                        If .Item("77").Cap1 <> 0 Then .Item("77").Total = ((mTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1)
                        ' A nonzero Cap2 is taken as a direct amount and replaces the hours-based
                        ' value, so Cap1 3 and Cap2 90 give Total 90.
                        If .Item("77").Cap2 <> 0 Then .Item("77").Total = .Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " + ex.Message)
        End Try
    End Function

    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
        End Try
    End Function

    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
        End Try
    End Function

    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts captured hours and minutes into money at the daily salary spread over eight hours,
    ''' and mirrors the result into RPGR1.
    ''' </summary>
    Function d_89_DESCUENTO_HORAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim TOTAL_HORAS As Double = 0
                    Dim TOTAL_MINUTOS As Double = 0
                    ' When the concept is not captured, both partial amounts stay 0, so Total and
                    ' RPGR1 are both set to 0 below.
                    If .Item("89").Capturado Then
                        ' Hours part: SueldoDiario 400 and Cap1 2 give 400 / 8 * 2 = 100.
                        If .Item("89").Cap1 <> 0 Then TOTAL_HORAS = ((mTRABAJADOR.SueldoDiario / 8) * .Item("89").Cap1)
                        ' Minutes part at one sixtieth of the hourly rate: SueldoDiario 400 and
                        ' Cap2 30 give 400 / 8 / 60 * 30 = 25, so Total becomes 125 with the hours
                        ' example above.
                        If .Item("89").Cap2 <> 0 Then TOTAL_MINUTOS = ((mTRABAJADOR.SueldoDiario / 8 / 60) * .Item("89").Cap2)
                    End If
                    .Item("89").Total = TOTAL_HORAS + TOTAL_MINUTOS
                    ' RPGR1 always receives the same amount as concept 89, including 0, so it must
                    ' not be set independently before this runs.
                    .Item("RPGR1").Total = .Item("89").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_89_DESCUENTO_HORAS_ : " + ex.Message)
        End Try
    End Function

    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key "91" is computed independently of "90" even though both methods carry the same
    ''' descriptive suffix.
    ''' </summary>
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike the captured concepts, this one is not gated on Capturado: each run overwrites Cap1
    ''' and Total with the value fetched for the worker and period.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The lookup uses the trimmed worker key plus the period's current
                        ' sequence and period key, so the same worker can get a different amount
                        ' in each sequence.
                        mCONCEPTOS.Item("99").Cap1 = CCnNomina.CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim(), mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net total to whole units for workers paid in cash, keeping the removed cents in
    ''' REDO and adding them to DEDU; TOTA and DEDU must already be computed before this runs.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The comparison trims and upper-cases TipoPago, so values such as "efectivo "
                ' also qualify; other payment types leave TOTA, REDO and DEDU untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim val As Double = .Item("TOTA").Total
                    ' Math.Round with zero decimals rounds halves to the even integer, so 1234.5
                    ' becomes 1234 while 1235.5 becomes 1236.
                    Dim ent As Double = Math.Round(val, 0)
                    ' The difference is negative when TOTA was rounded up: 1234.56 gives 1235 and
                    ' dec -0.44; 1234.30 gives 1234 and dec 0.30.
                    Dim dec As Double = .Item("TOTA").Total - ent
                    dec = Math.Round(dec, 2)
                    .Item("REDO").Total = dec
                    ' TOTA becomes the whole amount and REDO holds the signed cents removed from
                    ' it.
                    .Item("TOTA").Total = ent

                    ' DEDU moves by the signed cents: -0.44 lowers it by 0.44 and 0.30 raises it
                    ' by 0.30, which keeps deductions matched with the rounded net total.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days of aguinaldo are only taken from capture; without Capturado the Total keeps its
    ''' previous value.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days of PTU follow the same capture-only rule as DAGU.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CCnNomina.CLS_PERIODO, ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days for the worker within the period or cut range, unless a
    ''' captured value overrides the count.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CCnNomina.CLS_PERIODO,
                    ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iDIASF As Integer = 0

                        ' A captured value wins: Total takes Cap1 and Exit Try skips the table
                        ' count entirely, leaving Cap1 as entered.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                            Exit Try
                        End If

                        ' Counting only happens when PagoVigencia is "NO"; for any other value,
                        ' neither Cap1 nor Total is changed here.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim sFiltro As String
                            Dim dtrAusentismos() As System.Data.DataRow

                            Dim dInicio, dFin As Date

                            ' The leading-dot dates belong to mPERIODO because it is the innermost
                            ' With; TipoCorteAusentismo "A" selects the cut dates, any other value
                            ' the period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dInicio = .FechaCorteInicial
                                dFin = .FechaCorteFinal
                            Else
                                dInicio = .FechaInicial
                                dFin = .FechaFinal
                            End If

                            ' A last movement inside the range moves the start up to that date, so
                            ' with a range of 1 to 15 and FechaUltimoMov on the 10th only days 10
                            ' to 15 are counted.
                            If mTRABAJADOR.FechaUltimoMov >= dInicio And mTRABAJADOR.FechaUltimoMov <= dFin Then dInicio = mTRABAJADOR.FechaUltimoMov

                            ' Rows must match the trimmed worker key, fall on or between the start
                            ' and end dates written as dd/MM/yyyy, and have tipo 'F'.
                            sFiltro = "(cve146='" + mTRABAJADOR.Clave.Trim +
                                      "') and (fha194>='" + Format(dInicio, "dd/MM/yyyy") +
                                      "' and fha194<='" + Format(dFin, "dd/MM/yyyy") +
                                      "') and (tipo ='F')"
                            ' Every matching row in gdtFALTAS counts as one day, so the count is
                            ' the number of returned rows.
                            dtrAusentismos = gdtFALTAS.Select(sFiltro)
                            iDIASF = dtrAusentismos.Length
                            ' Workers whose ClaveTipoNomina is "1" are capped at 6: 8 matching
                            ' rows give 6, 4 rows stay 4; other payroll types have no cap.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And iDIASF > 6 Then iDIASF = 6

                            ' Cap1 and Total are both set so the computed count is stored the same
                            ' way as a captured one.
                            mCONCEPTOS.Item("DIASF").Cap1 = iDIASF
                            mCONCEPTOS.Item("DIASF").Total = iDIASF


                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paternity leave days from gdtAUSENTISMOSc, with the same capture override and date
    ''' range as DIASF but without the PagoVigencia condition.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CCnNomina.CLS_PERIODO,
                    ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iDPXP As Integer = 0

                        ' A captured value is used as is and Exit Try skips the count.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Exit Try
                        End If

                        Dim sFiltro As String
                        Dim dtrAusentismos() As System.Data.DataRow

                        Dim dInicio, dFin As Date

                        ' Uses TipoCorteAusentismo, the same switch as unjustified absences, to
                        ' choose cut dates or period dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dInicio = .FechaCorteInicial
                            dFin = .FechaCorteFinal
                        Else
                            dInicio = .FechaInicial
                            dFin = .FechaFinal
                        End If

                        ' As in DIASF, a last movement within the range becomes the new start
                        ' date.
                        If mTRABAJADOR.FechaUltimoMov >= dInicio And mTRABAJADOR.FechaUltimoMov <= dFin Then dInicio = mTRABAJADOR.FechaUltimoMov

                        sFiltro = "(cve146='" + mTRABAJADOR.Clave.Trim +
                                  "') and (fha194>='" + Format(dInicio, "dd/MM/yyyy") +
                                  "' and fha194<='" + Format(dFin, "dd/MM/yyyy") +
                                  "') and (tipo ='PP')"
                        ' Only rows of tipo 'PP' for this worker within the range are returned;
                        ' their number becomes the day count, with no upper cap.
                        dtrAusentismos = gdtAUSENTISMOSc.Select(sFiltro)
                        iDPXP = dtrAusentismos.Length
                        mCONCEPTOS.Item("DPXP").Cap1 = iDPXP
                        mCONCEPTOS.Item("DPXP").Total = iDPXP
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES, with a capture override and
    ''' the same PagoVigencia condition as DIASF.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CCnNomina.CLS_PERIODO,
                    ByVal mCONCEPTOS As CCnNomina.CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iDINCAP As Integer = 0

                        ' Captured days take precedence and skip the table count.
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                            Exit Try
                        End If

                        ' For any PagoVigencia other than "NO", the concept is left unchanged.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim sFiltro As String
                            Dim dtrIncapac() As System.Data.DataRow

                            Dim dInicio, dFin As Date

                            ' This count has its own switch, TipoCorteIncapacidades, so
                            ' incapacities can use cut dates while absences use period dates, or
                            ' the reverse.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dInicio = .FechaCorteInicial
                                dFin = .FechaCorteFinal
                            Else
                                dInicio = .FechaInicial
                                dFin = .FechaFinal
                            End If

                            ' A last movement inside the range moves the start up to that date, as
                            ' in the other day counts.
                            If mTRABAJADOR.FechaUltimoMov >= dInicio And mTRABAJADOR.FechaUltimoMov <= dFin Then dInicio = mTRABAJADOR.FechaUltimoMov

                            ' This table uses CLAVE_TRABAJADOR and FECHA columns, and only rows
                            ' with tipo 'I' and clasificacion 'E' count.
                            sFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim +
                                      "') and (FECHA>='" + Format(dInicio, "dd/MM/yyyy") +
                                      "' and FECHA<='" + Format(dFin, "dd/MM/yyyy") +
                                      "') and (tipo ='I') and (clasificacion = 'E')"
                            dtrIncapac = gdtINCAPACIDADES.Select(sFiltro)
                            ' Each matching row adds one day, so 3 incapacity rows give DINCAP
                            ' Cap1 and Total of 3.
                            iDINCAP = dtrIncapac.Length
                            mCONCEPTOS.Item("DINCAP").Cap1 = iDINCAP
                            mCONCEPTOS.Item("DINCAP").Total = iDINCAP

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function

#End Region


End Class
