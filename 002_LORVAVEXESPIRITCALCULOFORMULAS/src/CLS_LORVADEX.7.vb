' Computes one worker's payroll concepts for one period by reading and writing entries of a shared
' concept collection keyed by codes such as "65H", "TOTA", "CHEQ", "DVIG" and "PIMSP". Each
' function receives the worker, the period and the collection, then stores its result in an
' entry's Total, and sometimes in Cap1, Exento or Gravado, so later functions depend on totals
' written by earlier ones. The day counts (DVAC, DPXP, DVIG, DAUS, DINCAP) feed the tope of
' concept 49 and the PIMSP provision. The AJUS and REDO steps rewrite the net in TOTA or CHEQ and
' add the removed fraction to DEDU. Every function catches its own exceptions and shows them in a
' message box instead of rethrowing, so entries written before the failure stay as they are.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first non-zero captured amount, checking Cap1, then Cap2, then Cap3. With Cap1 =
    ''' 0, Cap2 = 150 and Cap3 = 80, Total becomes 150. When all three are zero, Total is not
    ''' assigned and keeps whatever it held before. The worker and period arguments are not read.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS


            If (CONCEPTOS("65H").Cap1 <> 0) Then
                CONCEPTOS("65H").Total = CONCEPTOS("65H").Cap1
            ElseIf (CONCEPTOS("65H").Cap2 <> 0) Then
                CONCEPTOS("65H").Total = CONCEPTOS("65H").Cap2

            ElseIf (CONCEPTOS("65H").Cap3 <> 0) Then
                CONCEPTOS("65H").Total = CONCEPTOS("65H").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Acts only when the "65I" entry is marked as captured. Total then takes Cap1, or 0 when Cap1
    ''' is 0, and Cap2 and Cap3 are never consulted. An uncaptured entry keeps its existing Total.
    ''' The balances collection is not read.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("65I").Capturado = True) Then
                If (CONCEPTOS("65I").Cap1 <> 0) Then
                    CONCEPTOS("65I").Total = CONCEPTOS("65I").Cap1
                Else
                    ' The explicit zero makes a captured entry with Cap1 = 0 end at 0, unlike the
                    ' Cap1/Cap2/Cap3 fallback functions, which leave Total untouched in that case.
                    CONCEPTOS("65I").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as the "65I" function, applied to "65J". Only Cap1 counts, a captured zero
    ''' forces Total to 0, and an uncaptured entry is left alone.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("65J").Capturado = True) Then
                If (CONCEPTOS("65J").Cap1 <> 0) Then
                    CONCEPTOS("65J").Total = CONCEPTOS("65J").Cap1
                Else
                    CONCEPTOS("65J").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    'S.10
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Works on mCONCEPTOS directly with the same capture rule: a captured "66" gets Cap1 or 0,
        ' and an uncaptured one is left unchanged. Neither the balances nor the annual collection
        ' is read.
        Try

            If (mCONCEPTOS("66").Capturado = True) Then
                If (mCONCEPTOS("66").Cap1 <> 0) Then
                    mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap1
                Else
                    mCONCEPTOS("66").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1, Cap2, Cap3 fallback for "66A". The first non-zero capture wins, and Total is left
    ''' unchanged when all three are zero.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("66A").Cap1 <> 0) Then
                CONCEPTOS("66A").Total = CONCEPTOS("66A").Cap1
            ElseIf (CONCEPTOS("66A").Cap2 <> 0) Then
                CONCEPTOS("66A").Total = CONCEPTOS("66A").Cap2

            ElseIf (CONCEPTOS("66A").Cap3 <> 0) Then
                CONCEPTOS("66A").Total = CONCEPTOS("66A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1, Cap2, Cap3 fallback for "66B". The first non-zero capture becomes Total, and Total is
    ''' not written when all three are zero.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("66B").Cap1 <> 0) Then
                CONCEPTOS("66B").Total = CONCEPTOS("66B").Cap1
            ElseIf (CONCEPTOS("66B").Cap2 <> 0) Then
                CONCEPTOS("66B").Total = CONCEPTOS("66B").Cap2

            ElseIf (CONCEPTOS("66B").Cap3 <> 0) Then
                CONCEPTOS("66B").Total = CONCEPTOS("66B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1, Cap2, Cap3 fallback for "66C". A negative capture is non-zero too, so it is taken as
    ''' the Total.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("66C").Cap1 <> 0) Then
                CONCEPTOS("66C").Total = CONCEPTOS("66C").Cap1
            ElseIf (CONCEPTOS("66C").Cap2 <> 0) Then
                CONCEPTOS("66C").Total = CONCEPTOS("66C").Cap2

            ElseIf (CONCEPTOS("66C").Cap3 <> 0) Then
                CONCEPTOS("66C").Total = CONCEPTOS("66C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1, Cap2, Cap3 fallback for "66D". Later captures are ignored once an earlier one is
    ''' non-zero.
    ''' </summary>
    Public Function d_66D_BAZAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("66D").Cap1 <> 0) Then
                CONCEPTOS("66D").Total = CONCEPTOS("66D").Cap1
            ElseIf (CONCEPTOS("66D").Cap2 <> 0) Then
                CONCEPTOS("66D").Total = CONCEPTOS("66D").Cap2

            ElseIf (CONCEPTOS("66D").Cap3 <> 0) Then
                CONCEPTOS("66D").Total = CONCEPTOS("66D").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_66D_BAZAR_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1, Cap2, Cap3 fallback for "67". The balances argument is accepted but not used in the
    ''' calculation.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("67").Cap1 <> 0) Then
                CONCEPTOS("67").Total = CONCEPTOS("67").Cap1
            ElseIf (CONCEPTOS("67").Cap2 <> 0) Then
                CONCEPTOS("67").Total = CONCEPTOS("67").Cap2

            ElseIf (CONCEPTOS("67").Cap3 <> 0) Then
                CONCEPTOS("67").Total = CONCEPTOS("67").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1, Cap2, Cap3 fallback for "68". Total is untouched when nothing was captured.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS


            If (CONCEPTOS("68").Cap1 <> 0) Then
                CONCEPTOS("68").Total = CONCEPTOS("68").Cap1
            ElseIf (CONCEPTOS("68").Cap2 <> 0) Then
                CONCEPTOS("68").Total = CONCEPTOS("68").Cap2

            ElseIf (CONCEPTOS("68").Cap3 <> 0) Then
                CONCEPTOS("68").Total = CONCEPTOS("68").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1, Cap2, Cap3 fallback for "69". Total is untouched when all three captures are zero.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("69").Cap1 <> 0) Then
                CONCEPTOS("69").Total = CONCEPTOS("69").Cap1
            ElseIf (CONCEPTOS("69").Cap2 <> 0) Then
                CONCEPTOS("69").Total = CONCEPTOS("69").Cap2

            ElseIf (CONCEPTOS("69").Cap3 <> 0) Then
                CONCEPTOS("69").Total = CONCEPTOS("69").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Carries the worker's previous adjustment into the net and keeps only its whole part. Workers
    ''' whose TipoPago, trimmed and upper-cased, equals "EFECTIVO" have TOTA adjusted, and all
    ''' others have CHEQ adjusted. The dropped fraction goes to AJUS and is added to DEDU. For
    ''' example, TOTA 1234.75 plus AJUSTE_anterior 0.40 gives 1235.15, so NETO = 1235, AJUS = 0.15,
    ''' TOTA = 1235 and DEDU rises by 0.15.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        ' NETO is an Integer, so a net outside the Integer range raises an overflow when assigned.
        ' The handler then reports it before AJUS, TOTA or DEDU are written.
        Dim NETO As Integer
        Try
            CONCEPTOS = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Truncate cuts toward zero, so a negative sum of -10.30 gives NETO = -10 and
                ' AJUS = -0.30.
                NETO = Math.Truncate(CONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)

                ' AJUS must be computed before the next line overwrites TOTA, because it reads the
                ' old, unadjusted net.
                CONCEPTOS("AJUS").Total = CONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - NETO
                CONCEPTOS("TOTA").Total = NETO
                CONCEPTOS("DEDU").Total += CONCEPTOS("AJUS").Total
            Else
                ' The same carry and truncation as the cash branch, applied to CHEQ for every
                ' other payment type.
                NETO = Math.Truncate(CONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                CONCEPTOS("AJUS").Total = CONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - NETO
                CONCEPTOS("CHEQ").Total = NETO
                CONCEPTOS("DEDU").Total += CONCEPTOS("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rounds the net to a whole amount, stores the rounding difference in REDO and adds it to
    ''' DEDU. The branch choice on TipoPago matches the one in the adjustment function. For example,
    ''' TOTA 1234.56 gives elNETO = 1235 and REDO = -0.44, so DEDU gains -0.44.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim elREDONDEO, elNETO As Double

        Try
            CONCEPTOS = mCONCEPTOS

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round without a MidpointRounding argument rounds halves to the even
                ' integer. So 1234.50 becomes 1234 with REDO 0.50, while 1235.50 becomes 1236 with
                ' REDO -0.50.
                elNETO = Math.Round(CONCEPTOS("TOTA").Total, 0)
                elREDONDEO = CONCEPTOS("TOTA").Total - elNETO
                ' Rounding the Double difference to two decimals removes binary residue, such as
                ' 0.4399999, before it is stored.
                elREDONDEO = Math.Round(elREDONDEO, 2)
                CONCEPTOS("REDO").Total = elREDONDEO
                CONCEPTOS("TOTA").Total = elNETO
                CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total
            Else
                elNETO = Math.Round(CONCEPTOS("CHEQ").Total, 0)
                elREDONDEO = CONCEPTOS("CHEQ").Total - elNETO
                elREDONDEO = Math.Round(elREDONDEO, 2)
                CONCEPTOS("REDO").Total = elREDONDEO
                CONCEPTOS("CHEQ").Total = elNETO
                CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits the sum of social-welfare concepts into an exempt part, capped at a tope, and a taxed
    ''' excess. The tope is GetSalarioMinimo_ times the days in DVIG, DVAC, DPEND and DPXP,
    ''' truncated, so those day totals must already be set. For example, base 200 over 15 days gives
    ''' a tope of 3000. If "49" sums to 3500, then EX49 = 3000, EXEN gains 3000, PGR1 gains 500, and
    ''' Gravado is 500.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim DiasBase As Double
        Dim Diasmultiplicacion1 As Integer
        Dim TopeExento As Double
        Dim ExentoExcedente As Double

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            CONCEPTOS = mCONCEPTOS
            ' The day sum is stored in an Integer, so a fractional total is rounded to a whole day
            ' count before it multiplies the base.
            Diasmultiplicacion1 = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DPXP").Total
            DiasBase = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            TopeExento = DiasBase * Diasmultiplicacion1
            TopeExento = Math.Truncate(TopeExento)
            For Each i As Object In gPARAMS02.ConceptosPrevisionSocial
                ' The loop adds to "49" instead of assigning it, so any value already in that
                ' Total is included. A second call for the same worker adds every listed concept
                ' again.
                CONCEPTOS("49").Total += CONCEPTOS(i).Total
            Next
            ' This is the smaller of the accumulated total and the tope. When the total is at or
            ' below the tope, everything is exempt and Gravado ends at 0.
            ExentoExcedente = IIf(CONCEPTOS("49").Total <= TopeExento, CONCEPTOS("49").Total, TopeExento)
            CONCEPTOS("EX49").Total = ExentoExcedente
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
            CONCEPTOS("PGR1").Total += (CONCEPTOS("49").Total - CONCEPTOS("EX49").Total)

            CONCEPTOS("49").Exento = ExentoExcedente
            CONCEPTOS("49").Gravado = (CONCEPTOS("49").Total - CONCEPTOS("49").Exento)


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Sets the vacation days. When the entry is captured, a non-zero Cap1 is used, and a captured
    ''' zero leaves Total as it was. Otherwise the worker's DiasVacaciones() is written, but only
    ''' when it is positive. The result feeds the "49" tope and must be known before "DVIG"
    ''' subtracts it.
    ''' </summary>
    Public Overridable Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasVac As Integer = 0
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVAC").Capturado = True Then
                If CONCEPTOS("DVAC").Cap1 <> 0 Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If
            Else
                DiasVac = TRABAJADOR.DiasVacaciones()
                If DiasVac > 0 Then
                    CONCEPTOS("DVAC").Total = DiasVac
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Counts paternity-leave absence records for the worker within the period and writes the count
    ''' to both Cap1 and Total. A captured entry short-circuits with Total = Cap1, even when Cap1 is
    ''' 0, and the absence table is not consulted.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim FechaInicioPeriodo, FechaFinPeriodo As DateTime
        Dim drsAUS() As DataRow
        Dim strFiltro As String
        Dim DiasPP As Integer = 0
        Dim PERIODO As CLS_PERIODO
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            If CONCEPTOS("DPXP").Capturado Then
                CONCEPTOS("DPXP").Total = CONCEPTOS("DPXP").Cap1
                Exit Function
            End If

            ' A TipoCorteAusentismo of "A" counts absences between the period's cut dates. Any
            ' other value uses the period's own start and end dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                FechaInicioPeriodo = PERIODO.FechaCorteInicial
                FechaFinPeriodo = PERIODO.FechaCorteFinal
            Else
                FechaInicioPeriodo = PERIODO.FechaInicial
                FechaFinPeriodo = PERIODO.FechaFinal
            End If
            ' A worker whose last movement falls inside the window is counted only from that date.
            ' For a window of the 1st to the 15th and a movement on the 8th, absences from the 8th
            ' to the 15th are counted.
            If TRABAJADOR.FechaUltimoMov >= FechaInicioPeriodo And TRABAJADOR.FechaUltimoMov <= FechaFinPeriodo Then
                FechaInicioPeriodo = TRABAJADOR.FechaUltimoMov
            End If

            ' The worker key has its apostrophes doubled so it stays a single quoted literal
            ' inside the DataTable filter expression.
            strFiltro = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & _
                        "') and (fha194>='" & Format(FechaInicioPeriodo, "dd/MM/yyyy") & _
                        "' and fha194<='" & Format(FechaFinPeriodo, "dd/MM/yyyy") & _
                        "') and (tipo ='PP')"

            drsAUS = gdtAUSENTISMOSc.Select(strFiltro)
            ' Each matching 'PP' row counts as one day, so the count is the number of records, not
            ' a sum of any duration column.
            DiasPP = drsAUS.Length
            CONCEPTOS("DPXP").Cap1 = DiasPP

            CONCEPTOS("DPXP").Total = DiasPP

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the current working days. A captured entry uses a non-zero Cap1 and otherwise stays
    ''' unchanged. An uncaptured entry gets DiasTrabajados minus the "DVAC" and "DPXP" totals, so
    ''' those two must be computed first. For example, 15 worked days minus 3 vacation days and 2
    ''' leave days gives 10.
    ''' </summary>
    Public Overridable Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrabajador As Integer = 0
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado = True Then
                If CONCEPTOS("DVIG").Cap1 <> 0 Then
                    CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
                End If
            Else

                'diasTrabajados para el caso de DIAS VIGENTES se restan las vacaciones y el permiso por paternidad
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - (CONCEPTOS("DVAC").Total + CONCEPTOS("DPXP").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A non-zero Cap1, or a captured flag, makes the total the captured value plus the worker's
    ''' DiasAusentismo. With Cap1 = 2 and 1 recorded absence, DAUS is 3. Otherwise DAUS is only the
    ''' recorded absences.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado = True Then

                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1 + TRABAJADOR.DiasAusentismo
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's rest days with no capture check, so any captured value is always
    ''' replaced.
    ''' </summary>
    Public Overridable Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            CONCEPTOS = mCONCEPTOS
            CONCEPTOS("DDESC").Total = TRABAJADOR.DiasDescanso


        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A non-zero Cap1, or a captured flag, sets DINCAP to Cap1 and also subtracts it from DVIG.
    ''' With DVIG 15 and Cap1 2, DVIG ends at 13. The DVIG function assigns its total outright, so
    ''' this function must run after it for the reduction to remain. Uncaptured incapacity days come
    ''' from the worker and do not reduce DVIG.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado = True Then

                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
                CONCEPTOS("DVIG").Total -= CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = TRABAJADOR.DiasIncapacidad

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer provision from the latest rate row and the worker's integrated salary.
    ''' The fixed, excess, cash-benefit and maternity parts use period days minus incapacity days.
    ''' The risk, F, Q and G parts also subtract absence days, so the DAUS and DINCAP totals must
    ''' already be computed. PROIV receives F, PROCV receives G, and PIMSP receives the sum of all
    ''' eight parts.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim drsPORCImss() As DataRow

        'Cuotas
        Dim PorcCuotaFija, PorcExcedente, PorcPrestDin, PorcDisMaterno, PorcCesantia As Double
        Dim Q As Double
        Dim DiasAusentismos As Integer
        Dim Incapacidad As Integer
        Dim DiasBase, Multiplicación1, Multiplicación2, Multiplicación3, Multiplicación4, Multiplicación5 As Double
        Dim MultiplicacionF, MultiplicacionG, MultiplicacionAyD As Double
        Dim drsREGPAT() As DataRow
        Dim Factor, Topado, TopadoGuard As Double
        Dim drPRIMAS As DataRow
        Dim UltimosIntegrado As Double
        Dim UltimosCV, UltimosRETIRO, UltimosAPORT, topeMultipleCalculos As Double
        Try

            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            DiasBase = gPARAMS02.SalarioMinimoDf
            ' Two thresholds are derived from the DF minimum: 25 times the base caps the salary
            ' used in F and G, and 3 times the base is where the excess quota starts.
            topeMultipleCalculos = DiasBase * 25
            TopadoGuard = DiasBase * 3
            ' Sorting by FECHA descending makes row 0 the most recent rate row not later than the
            ' current time. If there is no such row, every percentage and Factor stays 0, so every
            ' part comes out as 0.
            drsPORCImss = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC") '2211

            If drsPORCImss.Length > 0 Then

                drPRIMAS = drsPORCImss(0)

                PorcCuotaFija = drPRIMAS("cfp")
                PorcExcedente = drPRIMAS("cpp")
                PorcPrestDin = drPRIMAS("pdp")
                PorcDisMaterno = drPRIMAS("crpp")
                PorcCesantia = drPRIMAS("ivp")
                Topado = drPRIMAS("guard")
                Factor = drPRIMAS("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. A null in any other rate
                ' column fails the Double conversion, and the handler reports it before any total
                ' is written.
                UltimosRETIRO = IIf(Not IsDBNull(drPRIMAS("retiro")), drPRIMAS("retiro"), 0)
                UltimosCV = IIf(Not IsDBNull(drPRIMAS("cvp")), drPRIMAS("cvp"), 0)
                UltimosAPORT = IIf(Not IsDBNull(drPRIMAS("APINF")), drPRIMAS("APINF"), 0)
            End If

            ' CInt rounds any fractional day total to the nearest integer, with halves going to
            ' even, before the day counts are subtracted.
            DiasAusentismos = CInt(CONCEPTOS("DAUS").Total)
            Incapacidad = CInt(CONCEPTOS("DINCAP").Total)
            drsREGPAT = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Replace("'", "''") & "'") '2211
            ' The first row for the worker supplies the risk percentage. A worker with no row gets
            ' 0, which makes the risk part zero.
            If drsREGPAT.Length > 0 Then
                drPRIMAS = drsREGPAT(0)
                UltimosIntegrado = drPRIMAS("RIESGO_TRABAJO")
            Else
                UltimosIntegrado = 0
            End If

            'A  CUOTA FIJA LIMITE .. .false.  LIMITE PATRONAL .. .false. 
            Multiplicación1 = DiasBase * (PERIODO.Dias - Incapacidad) * (PorcCuotaFija / 100)
            'B EXCEDENTE LIMITE   .. .false.  LIMITE PATRONAL .. .false. 
            If mTRABAJADOR.SueldoIntegrado > TopadoGuard Then
                ' Only the salary above three times the base pays this quota. With base 100,
                ' salary 450, 15 period days, 1 incapacity day and 1.1%, the result is 150 × 14 ×
                ' 0.011 = 23.1.
                Multiplicación2 = (mTRABAJADOR.SueldoIntegrado - TopadoGuard) * (PERIODO.Dias - Incapacidad) * (PorcExcedente / 100)
            Else
                Multiplicación2 = 0
            End If

            'C PRESTACIONES EN DINERO LIMITE .. .false.  LIMITE PATRONAL .. .false. 
            Multiplicación3 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - Incapacidad) * (PorcPrestDin / 100)
            'D DISTRIBUCION MATERNO   LIMITE .. .false.  LIMITE PATRONAL .. .false. 
            Multiplicación4 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - Incapacidad) * (PorcDisMaterno / 100)

            'S  RIESGO DE TRABAJO     LIMITE .. .false.  LIMITE PATRONAL .. .false. 
            Multiplicación5 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (Incapacidad + DiasAusentismos)) * (UltimosIntegrado / 100)

            'F Guardería y PP: LIMITE .. .false.  LIMITE PATRONAL .. .false. 

            If mTRABAJADOR.SueldoIntegrado >= topeMultipleCalculos Then
                ' At or above 25 times the base, the salary is replaced by DiasBase × Factor, so
                ' higher salaries add nothing more to F.
                MultiplicacionF = DiasBase * Factor * (PERIODO.Dias - (Incapacidad + DiasAusentismos)) * (PorcCesantia / 100)
            Else
                MultiplicacionF = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (Incapacidad + DiasAusentismos)) * (PorcCesantia / 100)
            End If
            ' Q applies the "guard" percentage to the full integrated salary, with no 25-times
            ' cap.
            Q = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (Incapacidad + DiasAusentismos)) * (Topado / 100)

            'G Invalidez y Vida: LIMITE .. .false.  LIMITE PATRONAL .. .false. 

            If mTRABAJADOR.SueldoIntegrado >= topeMultipleCalculos Then
                ' G follows the same cap as F, while AyD counts DVIG, DVAC and DPEND days instead
                ' of period days minus absences.
                MultiplicacionG = DiasBase * Factor * (PERIODO.Dias - (Incapacidad + DiasAusentismos)) * (UltimosCV / 100)  '2211 Cambio 
                MultiplicacionAyD = DiasBase * Factor * (CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total) * (UltimosAPORT / 100) '2211 Cambio 
            Else
                MultiplicacionG = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (Incapacidad + DiasAusentismos)) * (UltimosCV / 100) '2211 Cambio 
                MultiplicacionAyD = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total) * (UltimosAPORT / 100) '2211 Cambio 
            End If

            CONCEPTOS("PROIV").Total = MultiplicacionF
            CONCEPTOS("PROCV").Total = MultiplicacionG
            ' PROIV and PROCV are components already included in this sum, not amounts to be added
            ' on top of PIMSP.
            CONCEPTOS("PIMSP").Total = Multiplicación1 + Multiplicación2 + Multiplicación3 + Multiplicación4 + Multiplicación5 + MultiplicacionF + Q + MultiplicacionG

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
End Class
