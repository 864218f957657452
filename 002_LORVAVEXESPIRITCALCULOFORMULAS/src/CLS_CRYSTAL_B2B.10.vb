' Payroll formula methods for individual concepts, each taking a worker, a period and the concept
' collection, and writing results into that collection's entries by concept code. Most deduction
' methods copy the captured amount Cap1 into Total and leave uncaptured concepts as they were. The
' day-count methods count matching rows in the shared global tables gdtFALTAS, gdtAUSENTISMOSc and
' gdtINCAPACIDADES, within a date window chosen by the gPARAMS02 settings. AJUS and REDO rewrite
' the already computed TOTA or CHEQ net and add the leftover fraction to DEDU, so they need those
' totals filled in first. Every method shows any exception in a message box and swallows it, and
' none sets a return value.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports Consoft


Partial Public Class CLS_CRYSTAL_B2B

    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured concept takes its typed amount Cap1 as Total. When Capturado is false, Total
    ''' keeps whatever value it had before this call.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' If Item throws, the Catch below shows the message and Total stays unchanged, so
                ' the payroll run goes on without this concept.
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-copy rule as concept 80, applied to concept 81.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured amount for concept 82 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured amount for concept 83 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured amount for concept 84 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The key "84A" is alphanumeric, so it must match the collection's key exactly, including case
    ''' handling done by the collection.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured amount for concept 69 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured amount for concept 73 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the plain copy methods, this one zeroes Total first, so an uncaptured concept 77 ends
    ''' at 0 rather than keeping an earlier value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mSDI As CLS_TRABAJADORc = mTRABAJADOR
                .Item("77").Total = 0

                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0 Then
                        ' Cap1 is a count of hours priced at one eighth of the daily wage, e.g.
                        ' SueldoDiario 400 and Cap1 3 give (400 / 8) * 3 = 150.
                        .Item("77").Total = (mSDI.SueldoDiario / 8) * .Item("77").Cap1
                    End If
                    '------------- 03.04.2017 Solicitud pago de Tiempo Extra
                    If .Item("77").Cap2 <> 0 Then
                        ' A nonzero Cap2 replaces the hour-based figure with a flat amount, so
                        ' when both captures are filled Cap2 wins, e.g. Cap1 3 and Cap2 500 give
                        ' 500.
                        .Item("77").Total = .Item("77").Cap2
                    End If
                    '------------- 03.04.2017 Solicitud pago de Tiempo Extra
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured amount for concept 85 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured amount for concept 86 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Captured amount for concept 87 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Captured amount for concept 90 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Captured amount for concept 91 becomes its Total; otherwise nothing is written.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 99 ignores Capturado: Cap1 is always overwritten by the value GetSobreGiro returns
    ''' for the trimmed worker key, the period's current sequence and the period key.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                ' Total mirrors the fetched Cap1, so a captured value typed by a user does not
                ' survive this method.
                .Item("99").Total = .Item("99").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Drops the fraction from the net pay and carries it as the AJUS deduction. Cash workers
    ''' adjust TOTA, everyone else adjusts CHEQ.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Integer holder for the truncated net; CInt throws on a sum outside the Integer range,
        ' which lands in the Catch and leaves every total untouched.
        Dim mtotal As Integer

        Try

            With mCONCEPTOS

                ' TipoPago is trimmed and uppercased, so "efectivo " also counts as cash; any
                ' other value, including empty, takes the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then

                    ' The previous adjustment is added before truncating, e.g. TOTA 1234.75 plus
                    ' AJUSTE_anterior 0.40 gives 1235.15, truncated to 1235.
                    mtotal = CInt(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    ' Residue is the part cut off, 1235.15 - 1235 = 0.15 in the example.
                    ' Truncation goes toward zero, so a sum of -3.6 gives -3 and a residue of
                    ' -0.6.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - mtotal
                    .Item("TOTA").Total = mtotal
                    ' DEDU grows by the residue, so TOTA plus DEDU keeps the pre-adjustment amount
                    ' plus AJUSTE_anterior.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else

                    ' Same truncation as the cash branch, applied to the CHEQ total instead of
                    ' TOTA.
                    mtotal = CInt(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - mtotal
                    .Item("CHEQ").Total = mtotal
                    .Item("DEDU").Total += .Item("AJUS").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds cash net pay to whole units and books the difference as the REDO deduction; non-cash
    ''' workers are left untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lTOTAL As Double
        Dim lREDO As Double

        Try

            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then

                    ' Math.Round with no rounding mode uses banker's rounding, so 1234.5 becomes
                    ' 1234 while 1235.5 becomes 1236.
                    lTOTAL = Math.Round(.Item("TOTA").Total, 0)
                    ' E.g. TOTA 1234.60 rounds to 1235, giving REDO -0.40, which lowers DEDU by
                    ' 0.40. If AJUS has already truncated TOTA to a whole number, the residue here
                    ' is 0.
                    lREDO = .Item("TOTA").Total - lTOTAL
                    ' Rounding the residue to two decimals removes floating-point noise left by
                    ' the subtraction.
                    lREDO = Math.Round(lREDO, 2)

                    .Item("REDO").Total = lREDO
                    .Item("TOTA").Total = lTOTAL

                    .Item("DEDU").Total += .Item("REDO").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Days of unjustified absence. A captured value is used as is; otherwise it counts rows of
    ''' type 'F' in gdtFALTAS for the worker inside the period window.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada( _
 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
 ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mSDI As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim filas() As DataRow
            Dim lstrCriterio As String
            Dim mDias As Integer = 0

            Dim mINICIO As Date
            Dim mFIN As Date

            With mCONCEPTO
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else

                    ' When PagoVigencia is anything but "NO", neither Cap1 nor Total is written,
                    ' so both keep their earlier values.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        ' Setting "A" counts absences between the period's cut dates; any other
                        ' value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mINICIO = mPER.FechaCorteInicial
                            mFIN = mPER.FechaCorteFinal
                        Else
                            mINICIO = mPER.FechaInicial
                            mFIN = mPER.FechaFinal
                        End If

                        ' A worker whose last movement falls inside the window is counted only
                        ' from that date on, so absences before it are ignored.
                        If mSDI.FechaUltimoMov >= mINICIO And mSDI.FechaUltimoMov <= mFIN Then mINICIO = mSDI.FechaUltimoMov

                        ' The worker key and both dates are placed inside quoted literals of a
                        ' DataTable filter, and the dates are written day/month/year.
                        lstrCriterio = "(cve146='" & mSDI.Clave.Trim & "') " & _
                                       "and (fha194>='" & Format(mINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(mFIN, "dd/MM/yyyy") & "') " & _
                                       "and (tipo ='F')"

                        filas = gdtFALTAS.Select(lstrCriterio)

                        ' Each matching row counts as one day, so duplicate rows for the same date
                        ' are counted twice.
                        mDias = filas.Length

                        ' Payroll type "1" is capped at 6 days, e.g. 8 matching rows give 6; other
                        ' payroll types keep the full count.
                        If mSDI.ClaveTipoNomina.Trim = "1" And mDias > 6 Then mDias = 6

                        .Item("DIASF").Cap1 = mDias
                        .Item("DIASF").Total = mDias

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paternity leave days from gdtAUSENTISMOSc rows of type 'PP'. Unlike the other day counts, it
    ''' runs whatever PagoVigencia holds and has no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad( _
 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
 ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mSDI As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim filas() As DataRow
            Dim lstrCriterio As String
            Dim mDias As Integer = 0

            Dim mINICIO As Date
            Dim mFIN As Date

            With mCONCEPTO
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else

                    ' Uses the same absence cut setting as DIASF, so changing TipoCorteAusentismo
                    ' moves both windows together.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINICIO = mPER.FechaCorteInicial
                        mFIN = mPER.FechaCorteFinal
                    Else
                        mINICIO = mPER.FechaInicial
                        mFIN = mPER.FechaFinal
                    End If

                    ' Leave recorded before a last movement that falls inside the window is not
                    ' counted.
                    If mSDI.FechaUltimoMov >= mINICIO And mSDI.FechaUltimoMov <= mFIN Then mINICIO = mSDI.FechaUltimoMov

                    lstrCriterio = "(cve146='" & mSDI.Clave.Trim & "') " & _
                                   "and (fha194>='" & Format(mINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(mFIN, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='PP')"

                    filas = gdtAUSENTISMOSc.Select(lstrCriterio)

                    mDias = filas.Length

                    .Item("DPXP").Cap1 = mDias
                    .Item("DPXP").Total = mDias

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' General-illness disability days: gdtINCAPACIDADES rows of type 'I' with classification 'E',
    ''' counted inside the window and capped at 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mSDI As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim filas() As DataRow
            Dim lstrCriterio As String
            Dim mDias As Integer = 0

            Dim mINICIO As Date
            Dim mFIN As Date

            With mCONCEPTO
                If .Item("DINCAP").Capturado Then

                    .Item("DINCAP").Total = .Item("DINCAP").Cap1

                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        ' Disability windows follow TipoCorteIncapacidades, not the absence
                        ' setting, so the two groups can use different date ranges.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mINICIO = mPER.FechaCorteInicial
                            mFIN = mPER.FechaCorteFinal
                        Else
                            mINICIO = mPER.FechaInicial
                            mFIN = mPER.FechaFinal
                        End If

                        If mSDI.FechaUltimoMov >= mINICIO And mSDI.FechaUltimoMov <= mFIN Then mINICIO = mSDI.FechaUltimoMov

                        ' This table is filtered on CLAVE_TRABAJADOR and FECHA rather than the
                        ' cve146 and fha194 columns used by the absence tables.
                        lstrCriterio = "(CLAVE_TRABAJADOR='" & mSDI.Clave.Trim & "') " & _
                                       "and (FECHA>='" & Format(mINICIO, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFIN, "dd/MM/yyyy") & "') " & _
                                       "and (tipo ='I') and (clasificacion = 'E')"

                        filas = gdtINCAPACIDADES.Select(lstrCriterio)

                        mDias = filas.Length

                        If mSDI.ClaveTipoNomina.Trim = "1" And mDias > 6 Then mDias = 6

                        .Item("DINCAP").Cap1 = mDias
                        .Item("DINCAP").Total = mDias

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity disability days: same window, last-movement start, PagoVigencia guard and 6-day
    ''' cap as DINCAP, with classification 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mSDI As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim filas() As DataRow
            Dim lstrCriterio As String
            Dim mDias As Integer = 0

            Dim mINICIO As Date
            Dim mFIN As Date

            With mCONCEPTO
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mINICIO = mPER.FechaCorteInicial
                            mFIN = mPER.FechaCorteFinal
                        Else
                            mINICIO = mPER.FechaInicial
                            mFIN = mPER.FechaFinal
                        End If

                        If mSDI.FechaUltimoMov >= mINICIO And mSDI.FechaUltimoMov <= mFIN Then mINICIO = mSDI.FechaUltimoMov

                        lstrCriterio = "(CLAVE_TRABAJADOR='" & mSDI.Clave.Trim & "') " & _
                                       "and (FECHA>='" & Format(mINICIO, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFIN, "dd/MM/yyyy") & "') " & _
                                       "and (tipo ='I') and (clasificacion = 'M')"

                        filas = gdtINCAPACIDADES.Select(lstrCriterio)

                        mDias = filas.Length

                        ' The cap applies before both Cap1 and Total are written, so the stored
                        ' captured value is the capped count too.
                        If mSDI.ClaveTipoNomina.Trim = "1" And mDias > 6 Then mDias = 6
                        .Item("DIASM").Cap1 = mDias
                        .Item("DIASM").Total = mDias

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Work-risk disability days: same rules as DINCAP and DIASM, restricted to classification 'T'.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT( _
         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mSDI As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim filas() As DataRow
            Dim lstrCriterio As String
            Dim mDias As Integer = 0

            Dim mINICIO As Date
            Dim mFIN As Date

            With mCONCEPTO
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mINICIO = mPER.FechaCorteInicial
                            mFIN = mPER.FechaCorteFinal
                        Else
                            mINICIO = mPER.FechaInicial
                            mFIN = mPER.FechaFinal
                        End If

                        If mSDI.FechaUltimoMov >= mINICIO And mSDI.FechaUltimoMov <= mFIN Then mINICIO = mSDI.FechaUltimoMov

                        lstrCriterio = "(CLAVE_TRABAJADOR='" & mSDI.Clave.Trim & "') " & _
                                       "and (FECHA>='" & Format(mINICIO, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFIN, "dd/MM/yyyy") & "') " & _
                                       "and (tipo ='I') and (clasificacion = 'T')"

                        filas = gdtINCAPACIDADES.Select(lstrCriterio)

                        mDias = filas.Length

                        ' Each row is one day, e.g. 4 matching rows give Cap1 and Total of 4, and
                        ' 9 rows on payroll type "1" give 6.
                        If mSDI.ClaveTipoNomina.Trim = "1" And mDias > 6 Then mDias = 6
                        .Item("DIAST").Cap1 = mDias
                        .Item("DIAST").Total = mDias

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

End Class
