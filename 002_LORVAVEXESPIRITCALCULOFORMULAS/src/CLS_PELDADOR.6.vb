#Region "Importaciones"
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
#End Region

Partial Public Class CLS_PELDADOR : Implements I_FORMULARIO

    '#############################################################################################################################################
    ' Descripción: Redondea el neto a pagar de los trabajadores con forma de pago en efectivo
    '              
    ' Fecha:  Noviembre 1 de 2008
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################################################
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Applies only when the worker's payment type, trimmed and upper-cased, is "EFECTIVO"; for
        ' any other type TOTA, REDO and DEDU are left as they are.
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim decNeto As Double
        Dim redondeo As Double
        Try
            lCONCEPTOS = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with no mode rounds halves to even, so a total of 1234.5 becomes 1234
                ' and 1235.5 becomes 1236.
                decNeto = System.Math.Round(lCONCEPTOS("TOTA").Total, 0)
                ' The difference is taken from TOTA before TOTA is overwritten two lines below.
                ' Example: a total of 1234.56 gives a net of 1235 and a difference of -0.44, and a
                ' total of 1234.40 gives 1234 and +0.40.
                redondeo = lCONCEPTOS("TOTA").Total - decNeto
                redondeo = System.Math.Round(redondeo, 2)
                ' REDO must be set before the DEDU line, which adds REDO's value. With the example
                ' above, DEDU drops by 0.44 while TOTA rises to 1235, so the rounded net and the
                ' deductions move together.
                lCONCEPTOS("REDO").Total = redondeo
                lCONCEPTOS("TOTA").Total = decNeto
                lCONCEPTOS("DEDU").Total += lCONCEPTOS("REDO").Total
            Else

            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    ' Fecha Elaboración: Agosto 16/2018
    ' Descripción : Previsión social exenta y gravada
    ' Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Public Function c_49_PrevisionSocial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Caps the exempt part of social welfare at a daily base times the paid days, and splits
        ' concept 49 into exempt and taxed parts.
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lPERIODO As CLS_PERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim suma As Integer
            Dim exento As Double
            Dim UMA As Double
            Dim topeExento As Double
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS
            ' suma is an Integer, so the sum of the four day totals is rounded to a whole number,
            ' with halves going to even. Vigentes, vacaciones, pendientes and permiso con goce all
            ' count as paid days.
            suma = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DICG").Total
            UMA = GetSalarioMinimo_(lTRABAJADOR, lPERIODO)
            ' The exempt cap is the base from GetSalarioMinimo_ times the days, truncated toward
            ' zero. Example: a base of 103.74 and 15 days give 1556.1, which truncates to 1556.
            topeExento = UMA * suma
            topeExento = CType(Decimal.Truncate(topeExento), Double)
            Dim cn As Object
            ' Each concept code listed in gPARAMS02.ConceptosPrevisionSocial is added onto
            ' whatever total concept 49 already holds, so 49 ends up as the welfare total for this
            ' run.
            For Each cn In gPARAMS02.ConceptosPrevisionSocial
                mCONCEPTOS("49").Total += mCONCEPTOS(cn).Total
            Next
            ' The exempt amount is the smaller of the welfare total and the cap. Example: a total
            ' of 2000 with a cap of 1556 gives 1556 exempt and 444 taxed; a total of 1000 is fully
            ' exempt.
            exento = IIf(mCONCEPTOS("49").Total <= topeExento, mCONCEPTOS("49").Total, topeExento)
            mCONCEPTOS("EX49").Total = exento
            ' The exempt part is added to the general exempt accumulator EXEN, and only the excess
            ' over the cap is added to PGR1.
            mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX49").Total
            mCONCEPTOS("PGR1").Total += mCONCEPTOS("49").Total - mCONCEPTOS("EX49").Total
            mCONCEPTOS("49").Exento = exento
            mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PrevisionSocial : " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DVAC_DiasVacaciones
    '   Tipo: Subrutina
    '   Descripción: Calcula los días de vacaciones
    '   Creación: 6/3/2008
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Captured values take priority: the first nonzero of Cap1, Cap2 and Cap3 becomes the
        ' total, and if all three are zero the total is 0. Otherwise the worker's vacation days
        ' are used, with negative values turned into 0.
        Try
            With mCONCEPTOS("DVAC")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DPXP_DiasPermisoPaternidad
    '   Tipo: Subrutina
    '   Descripción: Días de permiso de paternidad
    '   Creación: 20/05/2010
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paternity-leave days, or takes the captured value. When captured, only Cap1 is
        ' used, unlike the other day concepts, which fall back to Cap2 and Cap3.
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim TotalDias As Integer
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO
            TotalDias = 0
            If lCONCEPTOS("DPXP").Capturado Then
                lCONCEPTOS("DPXP").Total = lCONCEPTOS("DPXP").Cap1
            Else
                Dim lFechaInicial, lFechaFinal As Date
                Dim filtro As String, lAUSENTISMOS() As DataRow
                ' A TipoCorteAusentismo of "A" counts over the period's cut-off dates; any other
                ' value counts over the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicial = lPERIODO.FechaCorteInicial
                    lFechaFinal = lPERIODO.FechaCorteFinal
                Else
                    lFechaInicial = lPERIODO.FechaInicial
                    lFechaFinal = lPERIODO.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, counting starts from that
                ' movement, so days before it are not counted.
                If lTRABAJADOR.FechaUltimoMov >= lFechaInicial And lTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicial = lTRABAJADOR.FechaUltimoMov
                End If
                ' Matches rows for this worker's trimmed key, of type 'PP', whose fha194 lies
                ' between the two dates written as dd/MM/yyyy text. Each matching row counts as
                ' one day.
                filtro = "(cve146='" & lTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                lAUSENTISMOS = gdtAUSENTISMOSc.Select(filtro)
                TotalDias = lAUSENTISMOS.Length
                ' The count is written into Cap1 as well as Total, so later reads of Cap1 see the
                ' computed value.
                lCONCEPTOS("DPXP").Cap1 = TotalDias
                lCONCEPTOS("DPXP").Total = TotalDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DPEND_DiasPendientes
    '   Tipo: Subrutina
    '   Descripción: Días PEND del periodo
    '   Creación: 14/03/2007
    '   Modifico: 10/Enero/2008
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Function c_DPEND_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, the total is the first nonzero of Cap1, Cap2 and Cap3, or 0 if all three
        ' are zero.
        Try
            With mCONCEPTOS("DPEND")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPEND_DiasPendientes : " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DVIG_DiasTrabajados
    '   Tipo: Subrutina
    '   Descripción: Calcula los días de trabajo
    '   Creación: 6/3/2008
    '   Modifico: 25/Nov/2008
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Overridable Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes worked days, or takes the first nonzero captured value. It reads the DICG and
        ' DPXP totals, so those two must be filled before this runs.
        Try
            Dim ldiasVg As Double
            Dim ldiasVac As Integer
            Dim ldiasPOT As Integer
            With mCONCEPTOS("DVIG")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' A worker with neither worked nor incapacity days gets a base of 0. Otherwise
                    ' the base is worked days plus absence days plus incapacity days.
                    If mTRABAJADOR.DiasTrabajados = 0 And mTRABAJADOR.DiasIncapacidad = 0 Then
                        ldiasVg = 0
                    Else
                        ldiasVg = mTRABAJADOR.DiasTrabajados + mTRABAJADOR.DiasAusentismo + mTRABAJADOR.DiasIncapacidad
                    End If
                    ldiasVac = mTRABAJADOR.DiasVacaciones
                    ldiasPOT = mTRABAJADOR.DiasPermiso
                    ' Permission days are subtracted only while they do not exceed the paid-leave
                    ' count in DICG. For example, 3 permission days against a DICG of 2 subtracts
                    ' nothing.
                    If mTRABAJADOR.DiasPermiso > mCONCEPTOS("DICG").Total Then ldiasPOT = 0
                    Dim ldíasfi As Double
                    If ldiasVg = 0 Then
                        ldíasfi = 0
                    Else
                        ldíasfi = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total
                    End If
                    ' Vacation days, permission days and paternity days are taken from the base.
                    ' Example: 15 worked days, 3 vacation days, 2 permission days with a DICG of
                    ' 2, and 0 paternity days give 10. Negative results are raised to 0 on the
                    ' next line.
                    mCONCEPTOS("DVIG").Total = ldiasVg - ldiasVac - ldiasPOT - mCONCEPTOS("DPXP").Total
                    .Total = IIf(.Total > 0, .Total, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajados : " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DAUS_DiasAusentismo
    '   Tipo: Subrutina
    '   Descripción: Calcula los días de ausentismo del periodo
    '   Creación: 14/03/2007
    '   Modifico: 10/Enero/2008
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Overridable Function c_DAUS_DiasAusentismo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts absences of type F, S or R for this worker and stores the count as a negative
        ' number, so that DNETO's sum subtracts them.
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim TotalDias As Integer
            Dim filtro As String, FaltasDesde As Date, lAUSENTISMOS() As DataRow
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO
            TotalDias = 0
            ' Counting starts at the last movement when it falls between the period's start and
            ' end dates, and otherwise at the cut-off start. Counting always ends at the cut-off
            ' end.
            If lTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And lTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                FaltasDesde = lTRABAJADOR.FechaUltimoMov
            Else
                FaltasDesde = lPERIODO.FechaCorteInicial
            End If
            filtro = "(cve146='" & lTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FaltasDesde, "dd/MM/yyyy") & "' and fha194<='" & Format(lPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo in ('F','S','R'))"
            lAUSENTISMOS = gdtFALTAS.Select(filtro)
            TotalDias = lAUSENTISMOS.Length
            ' A worker with 0 worked days gets 0 absences whatever the table holds, so absences
            ' never push a worker who did not work below zero.
            If mTRABAJADOR.DiasTrabajados = 0 Then
                lCONCEPTOS("DAUS").Total = 0
            Else
                lCONCEPTOS("DAUS").Total = TotalDias * -1
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismo: " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DIPE_DiasPermisoSinGoce
    '   Tipo: Subrutina
    '   Descripción: Días de permiso sin goce
    '   Creación: 12/Junio/2007
    '   Modifico: 10/Enero/2008  
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Overridable Function c_DIPE_DiasPermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unpaid-leave days come either from the first nonzero captured value or, when not
        ' captured, from counting gdtFALTAS rows of type P or O in the same date window as
        ' absences.
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim TotalDias As Integer
            Dim filtro As String, DiasPSGDesde As Date, lPERMISOSSINGOCE() As DataRow
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO
            TotalDias = 0
            Dim DIPE As CLS_CONCEPTO = mCONCEPTOS("DIPE")
            If DIPE.Capturado Then
                If DIPE.Cap1 <> 0 Then
                    DIPE.Total = DIPE.Cap1
                ElseIf DIPE.Cap2 <> 0 Then
                    DIPE.Total = DIPE.Cap2
                ElseIf DIPE.Cap3 <> 0 Then
                    DIPE.Total = DIPE.Cap3
                Else
                    DIPE.Total = 0
                End If
            Else
                If lTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And lTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                    DiasPSGDesde = lTRABAJADOR.FechaUltimoMov
                Else
                    DiasPSGDesde = lPERIODO.FechaCorteInicial
                End If
                filtro = "(cve146='" & lTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(DiasPSGDesde, "dd/MM/yyyy") & "' and fha194<='" & Format(lPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo in ('P','O'))"
                lPERMISOSSINGOCE = gdtFALTAS.Select(filtro)

                TotalDias = lPERMISOSSINGOCE.Length
                ' Stored as a negative number, like absences, so it reduces the net days in DNETO.
                lCONCEPTOS("DIPE").Total = TotalDias * -1
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DICG_DiasPermisoConGoce
    '   Tipo: Subrutina
    '   Descripción: Días de permiso con goce
    '   Creación: 12/Junio/2007
    '   Modifico: 10/Enero/2008
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Overridable Function c_DICG_DiasPermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paid-leave rows of type 'C' in gdtAUSENTISMOSc and stores the count as a positive
        ' total, with no captured override. Several other methods read this total: DVIG compares
        ' permission days against it, and DNETO, c_49 and c_PIMSP add it.
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim TotalDias As Integer
            Dim filtro As String, DiasPSGDesde As Date, lPERMISOSSINGOCE() As DataRow
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO
            TotalDias = 0
            If lTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And lTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                DiasPSGDesde = lTRABAJADOR.FechaUltimoMov
            Else
                DiasPSGDesde = lPERIODO.FechaCorteInicial
            End If
            filtro = "(cve146='" & lTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(DiasPSGDesde, "dd/MM/yyyy") & "' and fha194<='" & Format(lPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
            lPERMISOSSINGOCE = gdtAUSENTISMOSc.Select(filtro)

            TotalDias = lPERMISOSSINGOCE.Length
            lCONCEPTOS("DICG").Total = TotalDias
        Catch ex As Exception
            MessageBox.Show("c_DICG_DiasPermisoConGoce: " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DDESC_DiasDescanso
    '   Tipo: Subrutina
    '   Descripción: Calcula los días DESC del periodo
    '   Creación: 16/09/2008
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When not captured, rest days come straight from the worker. Either way Exento and
        ' Gravado are reset to 0, since day concepts carry no money split.
        Try
            With mCONCEPTOS("DDESC")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mTRABAJADOR.DiasDescanso
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDescanso : " & ex.Message)
        End Try
    End Function


    '#############################################################################################################
    '   Nombre: c_DINC_DiasIncapacidadGeneral
    '   Tipo: Función
    '   Descripción: Días de incapacidad del periodo
    '   Creación: 28/Julio/2007
    '   Modifico: 10/07/2012
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Overridable Function c_DINC_DiasIncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts general incapacity rows (classification 'E') for the worker in gdtINCAPACIDADES
        ' and stores the count as a negative number. The filter has no date condition and uses the
        ' key untrimmed, unlike the absence filters.
        Try
            Dim lRowsIncapacidades() As DataRow, lTotalIncapacidades As Integer
            With mCONCEPTOS("DINCAP")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Movimientos de incapacidad
                    lRowsIncapacidades = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='E'")
                    ' If Select gave no array, lTotalIncapacidades keeps its default of 0 and the
                    ' total becomes 0.
                    If Not lRowsIncapacidades Is Nothing Then
                        lTotalIncapacidades = lRowsIncapacidades.Length
                    End If
                    .Total = lTotalIncapacidades * -1
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DIMA_DiasIncapacidadMaternidad
    '   Tipo: Función
    '   Descripción: Días de incapacidad por maternidad del periodo
    '   Creación: 09/11/2011
    '   Modifico: 10/07/2012
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Overridable Function c_DIMA_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Works like c_DINC_DiasIncapacidadGeneral but counts maternity rows (classification 'M')
        ' into DIASM, again as a negative number.
        Try
            Dim lRowsIncapacidades() As DataRow, lTotalIncapacidades As Integer
            With mCONCEPTOS("DIASM")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Movimientos de incapacidad
                    lRowsIncapacidades = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='M'")
                    If Not lRowsIncapacidades Is Nothing Then
                        lTotalIncapacidades = lRowsIncapacidades.Length
                    End If
                    .Total = lTotalIncapacidades * -1
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DIRT_DiasIncapacidadRiesgo
    '   Tipo: Función
    '   Descripción: Días de incapacidad por riesgo de trabajo del periodo
    '   Creación: 09/11/20111
    '   Modifico: 10/07/2012
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Overridable Function c_DIRT_DiasIncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Works like c_DINC_DiasIncapacidadGeneral but counts work-risk rows (classification 'T')
        ' into DIAST, again as a negative number.
        Try
            Dim lRowsIncapacidades() As DataRow, lTotalIncapacidades As Integer
            With mCONCEPTOS("DIAST")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Movimientos de incapacidad
                    lRowsIncapacidades = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='T'")
                    If Not lRowsIncapacidades Is Nothing Then
                        lTotalIncapacidades = lRowsIncapacidades.Length
                    End If
                    .Total = lTotalIncapacidades * -1
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " & ex.Message)
        End Try
    End Function

    '#############################################################################################################
    '   Nombre: c_DNETO_DiasNetos
    '   Tipo: Subrutina
    '   Descripción: Calcula los días netos del periodo
    '   Creación: 04/10/2010
    '   Modifico: 
    'Modificado a CLS_TRABAJADORc 01/04/2018
    '#############################################################################################################
    Function c_DNETO_DiasNetos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Net days are the first nonzero captured value or, when not captured, the sum of every
        ' day concept computed above. That sum holds only if all of them ran first.
        Try
            With mCONCEPTOS("DNETO")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The negative absence, unpaid-leave and incapacity totals make this sum a
                    ' subtraction. Example: DVIG 10, DICG 2, DVAC 3, DAUS -1, DIPE 0, DINCAP -2,
                    ' DIASM 0 and DIAST 0 give a Cap1 of 12.
                    mCONCEPTOS("DNETO").Cap1 = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total
                    mCONCEPTOS("DNETO").Cap2 = mCONCEPTOS("DPEND").Total
                    ' Pending days are kept apart in Cap2 and then added. With Cap1 of 12 and
                    ' DPEND of 1, the total is 13.
                    mCONCEPTOS("DNETO").Total = mCONCEPTOS("DNETO").Cap1 + mCONCEPTOS("DNETO").Cap2
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the employer's social-security provision for the paid days, using the rate row in
    ''' force at the period start and the worker's work-risk percentage. It writes PROIV and PROCV
    ''' on their own as well as the overall total in PIMSP.
    ''' </summary>
    Function c_PIMSP_ProvisionImss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lperiodo As CLS_PERIODO
            Dim tasaCF As Double
            Dim tasaCP As Double
            Dim tasaPD As Double
            Dim tasaCRP As Double
            Dim tasaIV As Double
            Dim tasaGuard As Double
            Dim tasaRet As Double
            Dim tasaCV As Double
            Dim tasaCVLIV As Double
            Dim baseCF As Double, baseCP As Double, basePD As Double, baseCRP As Double, baseIV As Double, baseCV As Double, baseGuard As Double
            Dim faltasSist As Integer, faltasTra As Integer, faltasVac As Integer
            Dim PorRT As Double, BaseRT As Double
            Dim lREgPATRONAL As DataRow
            Dim tasaIVST As Double
            Dim salMinimoDF As Double
            Dim salDF25d As Double, salDF3d As Double, baseCVLIV As Double
            Dim rowDatosPIMSS() As DataRow

            lperiodo = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            salMinimoDF = gPARAMS02.SalarioMinimoDf
            ' Two thresholds come from the minimum-salary parameter: 25 times it caps the base for
            ' the IV and CV lines, and 3 times it is the floor above which the CP line applies.
            salDF25d = salMinimoDF * 25
            salDF3d = salMinimoDF * 3

            ' Takes the most recent rate row whose FECHA is not later than the period's start.
            ' If there is no such row every rate stays 0 and the provision comes out 0 with no
            ' error.
            rowDatosPIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If rowDatosPIMSS.Length > 0 Then
                lREgPATRONAL = rowDatosPIMSS(0)
                tasaCF = lREgPATRONAL("cfp")
                tasaCP = lREgPATRONAL("cpp")
                tasaPD = lREgPATRONAL("pdp")
                tasaCRP = lREgPATRONAL("crpp")
                tasaIV = lREgPATRONAL("ivp")
                tasaGuard = lREgPATRONAL("guard")
                tasaIVST = lREgPATRONAL("ivst")
                ' Only retiro, cvp and APINF are checked for database nulls, and they become 0.
                ' The other rate columns are assigned directly.
                tasaRet = IIf(Not IsDBNull(lREgPATRONAL("retiro")), lREgPATRONAL("retiro"), 0)
                tasaCV = IIf(Not IsDBNull(lREgPATRONAL("cvp")), lREgPATRONAL("cvp"), 0)
                tasaCVLIV = IIf(Not IsDBNull(lREgPATRONAL("APINF")), lREgPATRONAL("APINF"), 0)
            End If

            ' These locals are Integers, so fractional day totals are rounded to whole days,
            ' halves to even. The day count used by every line below is DVIG + DICG + DVAC +
            ' DPEND.
            faltasTra = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            faltasVac = mCONCEPTOS("DVAC").Total
            faltasSist = mCONCEPTOS("DPEND").Total
            Dim faltasINCAP As Integer
            Dim faltasIMSS As Integer
            faltasINCAP = mCONCEPTOS("DINCAP").Total
            faltasIMSS = mCONCEPTOS("DIASM").Total
            Dim faltasIRT As Integer
            faltasIRT = mCONCEPTOS("DIAST").Total
            Dim fatlasAUS As Integer
            fatlasAUS = mCONCEPTOS("DAUS").Total


            Dim lFALTASAUS As Integer = lCONCEPTOS("DAUS").Total
            Dim lFALTASINCAPA As Integer = lCONCEPTOS("DINCAP").Total

            rowDatosPIMSS = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rowDatosPIMSS.Length > 0 Then
                lREgPATRONAL = rowDatosPIMSS(0)
                PorRT = lREgPATRONAL("RIESGO_TRABAJO")
            Else
                PorRT = 0.0
            End If

            ' Example: a minimum salary of 100, 15 days and a rate of 10 give 100 * 15 * 0.10 =
            ' 150. This line always uses the minimum salary, not the worker's salary.
            baseCF = salMinimoDF * (faltasTra + faltasVac + faltasSist) * (tasaCF / 100)

            ' Only the part of the integrated salary above 3 times the minimum is charged.
            ' Example: a salary of 400 against a floor of 300 at 15 days and a rate of 1 gives 100
            ' * 15 * 0.01 = 15, and a salary of 300 or less gives 0.
            If mTRABAJADOR.SueldoIntegrado > salDF3d Then
                baseCP = (mTRABAJADOR.SueldoIntegrado - salDF3d) * (faltasTra + faltasVac + faltasSist) * (tasaCP / 100)
            Else
                baseCP = 0
            End If

            basePD = mTRABAJADOR.SueldoIntegrado * (faltasTra + faltasVac + faltasSist) * (tasaPD / 100)
            baseCRP = mTRABAJADOR.SueldoIntegrado * (faltasTra + faltasVac + faltasSist) * (tasaCRP / 100)
            BaseRT = mTRABAJADOR.SueldoIntegrado * (faltasTra + faltasVac + faltasSist) * (PorRT / 100)

            ' At or above 25 times the minimum, the salary is replaced by the minimum times the
            ' ivst factor from the rate row. Below that, the worker's integrated salary is used.
            If mTRABAJADOR.SueldoIntegrado >= salDF25d Then
                baseIV = salMinimoDF * tasaIVST * (faltasTra + faltasVac + faltasSist) * (tasaIV / 100)
            Else
                baseIV = mTRABAJADOR.SueldoIntegrado * (faltasTra + faltasVac + faltasSist) * (tasaIV / 100)
            End If
            baseGuard = mTRABAJADOR.SueldoIntegrado * (faltasTra + faltasVac + faltasSist) * (tasaGuard / 100)

            ' CV and the APINF line use the same 25-times-minimum switch as IV.
            If mTRABAJADOR.SueldoIntegrado >= salDF25d Then
                baseCV = salMinimoDF * tasaIVST * (faltasTra + faltasVac + faltasSist) * (tasaCV / 100)
                baseCVLIV = salMinimoDF * tasaIVST * (faltasTra + faltasVac + faltasSist) * (tasaCVLIV / 100)
            Else
                baseCV = mTRABAJADOR.SueldoIntegrado * (faltasTra + faltasVac + faltasSist) * (tasaCV / 100)
                baseCVLIV = mTRABAJADOR.SueldoIntegrado * (faltasTra + faltasVac + faltasSist) * (tasaCVLIV / 100)
            End If
            lCONCEPTOS("PROIV").Total = baseIV
            lCONCEPTOS("PROCV").Total = baseCV
            ' The provision is the sum of the CF, CP, PD, CRP, risk, IV, guarderías and CV lines.
            ' PROIV and PROCV hold the IV and CV lines on their own.
            lCONCEPTOS("PIMSP").Total = baseCF + baseCP + basePD + baseCRP + BaseRT + baseIV + baseGuard + baseCV
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_ProvisionImss : " & ex.Message)
        End Try
    End Function

End Class
