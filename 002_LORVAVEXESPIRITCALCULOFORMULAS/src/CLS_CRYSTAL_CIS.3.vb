' Computes individual payroll concepts for one worker and period. Each method reads captured
' inputs (Cap1, Cap2, Cap3, Capturado) from a keyed concept collection and writes back Total,
' Exento and Gravado. The methods return no value; their results travel through shared entries of
' that collection, chiefly the PGR1, EXEN and EX-prefixed accumulators, and through global
' parameters and data tables such as gPARAMS02. Some methods depend on others having run first:
' p_10C reads the exempt amounts set by p_17 and p_18, and p_13 and p_19 read day totals such as
' DVIG, DVAC and DAUS. Any exception stops the rest of a method, leaves its earlier writes in
' place, and is shown in a message box rather than passed to the caller.
Partial Public Class CLS_CRYSTAL_CIS

    Implements I_FORMULARIO
    '10C=c10CXD14-HORAS EXTRAS FIJAS
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Total is captured units times one seventh of the daily wage, times two; for example Cap1
        ' = 3 with SueldoDiario = 700 gives 3 × 100 × 2 = 600. Nothing changes when the concept is
        ' not captured. With a zero Total, the exempt and taxable parts stay 0 and EX10 and EXEN
        ' are left untouched.
        Try
            Dim Periodo As CLS_PERIODO : Periodo = mPERIODO
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR

            Dim SueldoFijo As Double

            If mCeptos.Item("10C").Capturado Then

                mCeptos.Item("10C").Total = mCeptos.Item("10C").Cap1 * (Tr.SueldoDiario / 7) * 2
                mCeptos.Item("10C").Exento = 0
                mCeptos.Item("10C").Gravado = 0

                SueldoFijo = GetSalarioMinimo_(Tr, Periodo)

                Dim e5VECES As Double

                e5VECES = SueldoFijo * 5

                If mCeptos.Item("10C").Total <> 0 Then

                    ' A worker earning no more than the minimum wage has the whole amount exempt.
                    ' Above it, half is exempt up to five minimum wages. With a minimum of 200 the
                    ' cap is 1000, so a Total of 600 splits into 300 exempt and 300 taxable, while
                    ' a Total of 2400 gives 1000 exempt and 1400 taxable.
                    If Tr.SueldoDiario <= SueldoFijo Then

                        mCeptos.Item("10C").Exento = mCeptos.Item("10C").Total
                        mCeptos.Item("10C").Gravado = 0

                    Else

                        If mCeptos.Item("10C").Total / 2 <= e5VECES Then
                            mCeptos.Item("10C").Exento = mCeptos.Item("10C").Total / 2
                            mCeptos.Item("10C").Gravado = mCeptos.Item("10C").Total / 2

                        Else
                            mCeptos.Item("10C").Exento = e5VECES
                            mCeptos.Item("10C").Gravado = mCeptos.Item("10C").Total - e5VECES

                        End If

                        ' The exempt amounts of 10, 17 and 18 are read as they stand in the
                        ' collection, so those concepts must be computed before this one for the
                        ' check to see them. The check applies only to workers above the minimum
                        ' wage.
                        Dim gEx As Double : gEx = (mCeptos.Item("10").Exento + mCeptos.Item("17").Exento + mCeptos.Item("18").Exento)

                        If gEx > e5VECES Then
                            ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                            mCeptos.Item("10C").Exento = 0
                            mCeptos.Item("10C").Gravado = mCeptos.Item("10C").Total
                        End If

                    End If

                    ' Both accumulators are added to, not assigned, so running this method twice
                    ' for the same period counts the exempt part twice.
                    mCeptos.Item("EX10").Total += mCeptos.Item("10C").Exento

                    mCeptos.Item("EXEN").Total += mCeptos.Item("10C").Exento

                End If

            End If


        Catch ex As Exception

            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the Total already in the collection is kept. The
    ''' whole Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            If mCeptos.Item("12").Capturado Then
                mCeptos.Item("12").Total = mCeptos.Item("12").Cap1
            End If

            mCeptos.Item("PGR1").Total += mCeptos.Item("12").Total

            mCeptos.Item("12").Exento = 0
            mCeptos.Item("12").Gravado = mCeptos.Item("12").Total - mCeptos.Item("12").Exento

        Catch ex As Exception

            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies 001 to 005, compared after trimming the key. A nonzero Cap1 is
    ''' taken as the amount; Cap3 = 1, or an uncaptured concept, calls for the formula; any other
    ''' captured state yields 0. The formula pays only workers flagged in gdtDATOsEXTRAS.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Periodo As CLS_PERIODO : Periodo = mPERIODO
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            '=========================================================================================
            Dim gSueldoFijo As Double : gSueldoFijo = gPARAMS02.SalarioMinimoDf
            Dim dAdd As Integer

            dAdd = Periodo.Dias

            '=========================================================================================

            Dim v13 As Double

            Dim IsCalculaComp As Boolean : IsCalculaComp = False
            v13 = 0

            ' Clearing Total first means that a worker outside the listed companies, or one who
            ' leaves through the exclusions below, ends with 0 for this concept. In those cases
            ' Exento and Gravado are not assigned and keep their earlier values.
            mCeptos.Item("13").Total = v13

            If mTRABAJADOR.ClaveCompania.Trim = "001" Or _
                  mTRABAJADOR.ClaveCompania.Trim = "002" Or _
                  mTRABAJADOR.ClaveCompania.Trim = "003" Or _
                  mTRABAJADOR.ClaveCompania.Trim = "004" Or _
                  mTRABAJADOR.ClaveCompania.Trim = "005" Then

                If mCONCEPTOS.Item("13").Capturado Then

                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then ' Monto capturado
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        v13 = mCONCEPTOS.Item("13").Total
                    ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then  ' por formula
                        IsCalculaComp = True
                    Else
                        v13 = 0
                        mCONCEPTOS.Item("13").Total = v13
                    End If

                Else
                    IsCalculaComp = True

                End If

                If IsCalculaComp = True Then

                    Dim EjecutivoRow() As DataRow, IsEjecutivo As Boolean : IsEjecutivo = False

                    ' Apostrophes in the worker key are doubled so the DataTable filter expression
                    ' stays valid. Only the first matching row is used, and a DBNull flag counts
                    ' as not executive.
                    EjecutivoRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Tr.Clave.Trim.Replace("'", "''") & "'")

                    If EjecutivoRow.Length > 0 Then
                        IsEjecutivo = IIf(Not IsDBNull(EjecutivoRow(0).Item("COMP_EJECUTIVA")), EjecutivoRow(0).Item("COMP_EJECUTIVA"), False)
                    End If

                    If IsEjecutivo Then

                        ' Whole keys of the comma-separated lists are matched; an empty key
                        ' never matches.
                        If Tr.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & Tr.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If Tr.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & Tr.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        Dim mDIAS As Double
                        Dim PrimaVacas As Double
                        mDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                        PrimaVacas = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                        Dim DiasAusentismos As Double : DiasAusentismos = mCONCEPTOS.Item("DAUS").Total

                        '============================================================
                        mDIAS = mCONCEPTOS.Item("DVIG").Total + PrimaVacas - DiasAusentismos

                        ' transportar dias pendientes 
                        '====================================================================
                        mDIAS += mCONCEPTOS.Item("DIASO").Total

                        If mDIAS <= 0 Then mDIAS = 0
                        '=============================================================

                        Dim Compensacion As Double
                        Dim PrcAguinaldo As Double : PrcAguinaldo = 0.13 '% fijo para todos
                        Dim v7d As Double

                        Dim v30d As Double

                        ' The 30 factors cancel, so the ceiling is 10 × minimum × 0.13 per day;
                        ' with a minimum of 200 and 15 days it is 3900. A daily wage of 1500 gives
                        ' 1500 × 0.13 × 15 = 2925, which is below the cap. A daily wage of 3000
                        ' gives 5850, which is cut to 3900. The cap therefore bites only above ten
                        ' minimum wages.
                        v7d = gSueldoFijo * 10

                        v30d = 30 * v7d

                        Compensacion = (v30d * PrcAguinaldo / 30) * mDIAS

                        v13 = (Tr.SueldoDiario * PrcAguinaldo) * mDIAS

                        If v13 > Compensacion Then v13 = Compensacion

                        mCONCEPTOS.Item("13").Cap2 = v13
                        mCONCEPTOS.Item("13").Total = v13

                    End If

                End If

                ' None of this concept is exempt; the whole value, captured or computed, is
                ' taxable.
                mCeptos.Item("13").Exento = 0
                mCeptos.Item("13").Gravado = (v13)

            End If

        Catch ex As Exception

            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same steps as p_12 for key 13A. A captured Cap1 replaces Total, otherwise the existing Total
    ''' is kept; all of it goes to PGR1 and is taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            If mCeptos.Item("13A").Capturado Then
                mCeptos.Item("13A").Total = mCeptos.Item("13A").Cap1
            End If

            mCeptos.Item("PGR1").Total += mCeptos.Item("13A").Total

            mCeptos.Item("13A").Exento = 0
            mCeptos.Item("13A").Gravado = mCeptos.Item("13A").Total - mCeptos.Item("13A").Exento

        Catch ex As Exception

            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Unlike p_12 and p_13A, the override is driven by a nonzero Cap1 rather than by Capturado, so
    ''' a captured zero leaves the existing Total in place.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            If mCeptos.Item("14").Cap1 <> 0 Then mCeptos.Item("14").Total = mCeptos.Item("14").Cap1

            mCeptos.Item("PGR1").Total += mCeptos.Item("14").Total

            mCeptos.Item("14").Exento = 0
            mCeptos.Item("14").Gravado = mCeptos.Item("14").Total - mCeptos.Item("14").Exento

        Catch ex As Exception

            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Both branches come to Cap1 × 2 × daily wage, since a zero Cap1 also gives 0 through the
    ''' formula. Cap2 is then added as a flat amount. For example, Cap1 = 2, SueldoDiario = 500 and
    ''' Cap2 = 100 give 2100, all taxable and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            If mCeptos.Item("15").Capturado Then

                If mCeptos.Item("15").Cap1 <> 0 Then
                    mCeptos.Item("15").Total = mCeptos.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCeptos.Item("15").Total = 0
                End If

            Else

                mCeptos.Item("15").Total = mCeptos.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

            End If

            mCeptos.Item("15").Total += mCeptos.Item("15").Cap2

            mCeptos.Item("PGR1").Total += mCeptos.Item("15").Total

            mCeptos.Item("15").Exento = 0
            mCeptos.Item("15").Gravado = mCeptos.Item("15").Total - mCeptos.Item("15").Exento

        Catch ex As Exception

            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap1 counts days at the daily wage; otherwise Cap2 is the amount.
    ''' An uncaptured concept keeps its existing Total. The whole amount is exempt and is not added
    ''' to PGR1 here.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            If mCeptos.Item("16").Capturado Then

                If mCeptos.Item("16").Cap1 <> 0 Then
                    mCeptos.Item("16").Total = mCeptos.Item("16").Cap1 * Tr.SueldoDiario
                Else
                    mCeptos.Item("16").Total = mCeptos.Item("16").Cap2
                End If

            End If

            mCeptos.Item("16").Exento = mCeptos.Item("16").Total
            mCeptos.Item("16").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 replaces Total only when captured, Cap2 is always added on top, and the sum goes to
    ''' PGR1 as fully taxable. p_16B and p_17B follow the same steps for their own keys.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            If mCeptos.Item("16A").Capturado Then
                mCeptos.Item("16A").Total = mCeptos.Item("16A").Cap1
            End If

            mCeptos.Item("16A").Total += mCeptos.Item("16A").Cap2

            mCeptos.Item("PGR1").Total += mCeptos.Item("16A").Total

            mCeptos.Item("16A").Exento = 0
            mCeptos.Item("16A").Gravado = mCeptos.Item("16A").Total - mCeptos.Item("16A").Exento

        Catch ex As Exception

            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)

        End Try
    End Function

    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            If mCeptos.Item("16B").Capturado Then
                mCeptos.Item("16B").Total = mCeptos.Item("16B").Cap1
            End If

            mCeptos.Item("16B").Total += mCeptos.Item("16B").Cap2

            mCeptos.Item("PGR1").Total += mCeptos.Item("16B").Total

            mCeptos.Item("16B").Exento = 0
            mCeptos.Item("16B").Gravado = mCeptos.Item("16B").Total - mCeptos.Item("16B").Exento

        Catch ex As Exception

            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)

        End Try
    End Function

    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            If mCeptos.Item("17B").Capturado Then
                mCeptos.Item("17B").Total = mCeptos.Item("17B").Cap1
            End If

            mCeptos.Item("17B").Total += mCeptos.Item("17B").Cap2

            mCeptos.Item("PGR1").Total += mCeptos.Item("17B").Total

            mCeptos.Item("17B").Exento = 0
            mCeptos.Item("17B").Gravado = mCeptos.Item("17B").Total - mCeptos.Item("17B").Exento

        Catch ex As Exception

            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double the daily wage plus a flat Cap2, and adds the whole amount to PGR1.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS

            Dim Periodo As CLS_PERIODO : Periodo = mPERIODO
            Dim SueldoFijo As Double

            SueldoFijo = GetSalarioMinimo_(Tr, Periodo)

            mCeptos.Item("17").Total = mCeptos.Item("17").Cap1 * Tr.SueldoDiario * 2 + mCeptos.Item("17").Cap2

            mCeptos.Item("PGR1").Total += mCeptos.Item("17").Total

            mCeptos.Item("17").Exento = 0

            ' Half the Total is exempt, capped at five minimum wages when Cap1 is below 2 and at
            ' ten otherwise; fractional counts such as 1.5 take the lower cap. Example: Cap1 = 1,
            ' SueldoDiario = 600 and Cap2 = 0 give a Total of 1200. With a minimum of 100, the
            ' half of 600 exceeds 500, so 500 is exempt and 700 taxable.
            If mCeptos.Item("17").Cap1 < 2 Then

                If mCeptos.Item("17").Total / 2 > SueldoFijo * 5 Then
                    mCeptos.Item("17").Exento = (SueldoFijo * 5)
                Else
                    mCeptos.Item("17").Exento = mCeptos.Item("17").Total / 2
                End If

            Else '----------------------- mas de un dia ----------------------

                If mCeptos.Item("17").Total / 2 > SueldoFijo * 10 Then
                    mCeptos.Item("17").Exento = (SueldoFijo * 10)
                Else
                    mCeptos.Item("17").Exento = mCeptos.Item("17").Total / 2
                End If

            End If

            ' EX17 is assigned, not added to, so it holds only this call's exempt part. p_10C
            ' reads the concept's Exento against its own cap.
            mCeptos.Item("EX17").Total = mCeptos.Item("17").Exento
            mCeptos.Item("17").Gravado = (mCeptos.Item("17").Total - mCeptos.Item("17").Exento)

        Catch ex As Exception

            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same steps as p_17 for concept 18, writing its exempt part to EX18. The cap of 5 or 10
    ''' minimum wages again depends on whether Cap1 is below 2.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : mCeptos = mCONCEPTOS
            Dim Periodo As CLS_PERIODO : Periodo = mPERIODO

            Dim SueldoFijo As Double : SueldoFijo = GetSalarioMinimo_(Tr, Periodo)

            mCeptos.Item("18").Total = mCeptos.Item("18").Cap1 * Tr.SueldoDiario * 2 + mCeptos.Item("18").Cap2

            mCeptos.Item("PGR1").Total += mCeptos.Item("18").Total

            mCeptos.Item("18").Exento = 0

            If mCeptos.Item("18").Cap1 < 2 Then

                If mCeptos.Item("18").Total / 2 > SueldoFijo * 5 Then
                    mCeptos.Item("18").Exento = (SueldoFijo * 5)
                Else
                    mCeptos.Item("18").Exento = mCeptos.Item("18").Total / 2
                End If

            Else '----------------------- mas de un dia ----------------------

                If mCeptos.Item("18").Total / 2 > SueldoFijo * 10 Then
                    mCeptos.Item("18").Exento = (SueldoFijo * 10)
                Else
                    mCeptos.Item("18").Exento = mCeptos.Item("18").Total / 2
                End If

            End If

            mCeptos.Item("EX18").Total = mCeptos.Item("18").Exento
            mCeptos.Item("18").Gravado = (mCeptos.Item("18").Total - mCeptos.Item("18").Exento)

        Catch ex As Exception

            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Runs only when DVIG minus DAUS is nonzero. The first nonzero of Cap3, Cap2 and Cap1 picks
    ''' the case. Cap3 multiplies Cap2 units by the daily wage, Cap2 alone uses the PrimaDominical
    ''' parameter, and Cap1 does the same after exclusion checks. In each case one minimum wage per
    ''' counted unit is exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Periodo As CLS_PERIODO, mCeptos As CLS_COLLECTION_CONCEPTOS
        Dim SueldoFijo As Double
        Dim TR As CLS_TRABAJADORc
        Try
            TR = mTRABAJADOR
            Periodo = mPERIODO
            mCeptos = mCONCEPTOS

            Dim dAUS As Double, dVIG As Double, dAPOYO As Double

            dVIG = mCONCEPTOS.Item("DVIG").Total
            dAUS = mCONCEPTOS.Item("DAUS").Total
            dAPOYO = dVIG - dAUS

            If dAPOYO <> 0 Then

                If mCeptos.Item("19").Cap1 <> 0 Or _
                    mCeptos.Item("19").Cap2 <> 0 Or _
                    mCeptos.Item("19").Cap3 <> 0 Or _
                    mCeptos.Item("19").Capturado Then

                    If mCeptos.Item("19").Cap3 <> 0 Then

                        mCeptos.Item("19").Total = mCeptos.Item("19").Cap2 * TR.SueldoDiario * mCeptos.Item("19").Cap3

                        SueldoFijo = GetSalarioMinimo_(TR, Periodo)

                        ' Only the excess over the exempt amount goes to PGR1, whereas the other
                        ' concepts here add their whole Total. Example: Cap2 = 2 and Cap3 = 0.5
                        ' with a daily wage of 400 give 400; against a minimum of 150, 300 is
                        ' exempt and 100 is taxable.
                        If (mCeptos.Item("19").Total > (SueldoFijo * mCeptos.Item("19").Cap2)) Then

                            mCeptos.Item("EX19").Total = (SueldoFijo * mCeptos.Item("19").Cap2)
                            mCeptos.Item("PGR1").Total += (mCeptos.Item("19").Total - (SueldoFijo * mCeptos.Item("19").Cap2))
                            mCeptos.Item("19").Exento = (SueldoFijo * mCeptos.Item("19").Cap2)
                            mCeptos.Item("19").Gravado = mCeptos.Item("19").Total - mCeptos.Item("19").Exento

                        Else

                            mCeptos.Item("EX19").Total = mCeptos.Item("19").Total
                            mCeptos.Item("19").Exento = mCeptos.Item("19").Total
                            mCeptos.Item("19").Gravado = mCeptos.Item("19").Total - mCeptos.Item("19").Exento

                        End If


                    ElseIf mCeptos.Item("19").Cap2 <> 0 Then


                        ' Example with a PrimaDominical parameter of 0.25: Cap2 = 2 and a daily
                        ' wage of 400 give 200. That is below 2 × 150, so all 200 is exempt and
                        ' nothing reaches PGR1.
                        mCeptos.Item("19").Total = mCeptos.Item("19").Cap2 * TR.SueldoDiario * gPARAMS02.PrimaDominical

                        SueldoFijo = GetSalarioMinimo_(TR, Periodo)

                        If (mCeptos.Item("19").Total > (SueldoFijo * mCeptos.Item("19").Cap2)) Then

                            mCeptos.Item("EX19").Total = (SueldoFijo * mCeptos.Item("19").Cap2)
                            mCeptos.Item("PGR1").Total += (mCeptos.Item("19").Total - (SueldoFijo * mCeptos.Item("19").Cap2))
                            mCeptos.Item("19").Exento = (SueldoFijo * mCeptos.Item("19").Cap2)
                            mCeptos.Item("19").Gravado = mCeptos.Item("19").Total - mCeptos.Item("19").Exento

                        Else

                            mCeptos.Item("EX19").Total = mCeptos.Item("19").Total
                            mCeptos.Item("19").Exento = mCeptos.Item("19").Total
                            mCeptos.Item("19").Gravado = mCeptos.Item("19").Total - mCeptos.Item("19").Exento

                        End If


                    ElseIf mCeptos.Item("19").Cap1 <> 0 Then

                        ' The worker type, department and position keys are searched, each with a
                        ' comma on both sides, within the parameter lists as stored. A hit, or a
                        ' rest day set to DOMINGO, leaves the method before anything is written,
                        ' including the EXEN update below.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TR.TipoTrabajador.Trim & ",") Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TR.ClaveDepartamento.Trim & ",") Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TR.ClavePuesto.Trim & ",") Then Exit Function

                        If TR.Descanso1.Trim = "DOMINGO" Or TR.Descanso2.Trim = "DOMINGO" Then Exit Function

                        mCeptos.Item("19").Total = mCeptos.Item("19").Cap1 * TR.SueldoDiario * gPARAMS02.PrimaDominical

                        SueldoFijo = GetSalarioMinimo_(TR, Periodo)

                        If (mCeptos.Item("19").Total > (SueldoFijo * mCeptos.Item("19").Cap1)) Then

                            mCeptos.Item("EX19").Total = (SueldoFijo * mCeptos.Item("19").Cap1)
                            mCeptos.Item("PGR1").Total += (mCeptos.Item("19").Total - (SueldoFijo * mCeptos.Item("19").Cap1))
                            mCeptos.Item("19").Exento = (SueldoFijo * mCeptos.Item("19").Cap1)
                            mCeptos.Item("19").Gravado = mCeptos.Item("19").Total - mCeptos.Item("19").Exento

                        Else

                            mCeptos.Item("EX19").Total = mCeptos.Item("19").Total
                            mCeptos.Item("19").Exento = mCeptos.Item("19").Total
                            mCeptos.Item("19").Gravado = mCeptos.Item("19").Total - mCeptos.Item("19").Exento

                        End If

                    End If
                End If
            End If
            ' Adds EX19 as it stands, so when no case ran in this call, the value already held in
            ' EX19 is what gets added.
            mCeptos.Item("EXEN").Total += mCeptos.Item("EX19").Total

        Catch ex As Exception

            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 pays days at the daily wage and copies the day count to DVAC.Cap1; a
    ''' captured zero Cap1 uses Cap2 as the amount. When not captured, the DVAC day total drives the
    ''' payment and is copied back into Cap1; if DVAC is not positive, the existing Total is kept.
    ''' The result goes to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc
            Dim mCeptos As CLS_COLLECTION_CONCEPTOS : Tr = mTRABAJADOR : mCeptos = mCONCEPTOS

            If mCeptos.Item("20").Capturado Then

                If mCeptos.Item("20").Cap1 <> 0 Then
                    mCeptos.Item("20").Total = (mCeptos.Item("20").Cap1 * Tr.SueldoDiario)

                    mCeptos.Item("DVAC").Cap1 = mCeptos.Item("20").Cap1

                Else
                    mCeptos.Item("20").Total = mCeptos.Item("20").Cap2

                End If

            Else

                If mCeptos.Item("DVAC").Total > 0 Then

                    mCeptos.Item("20").Total = Tr.SueldoDiario * mCeptos.Item("DVAC").Total
                    mCeptos.Item("20").Cap1 = mCeptos.Item("DVAC").Total

                End If

            End If

            mCeptos.Item("PGR1").Total += mCeptos.Item("20").Total
            mCeptos.Item("20").Exento = 0
            mCeptos.Item("20").Gravado = mCeptos.Item("20").Total - mCeptos.Item("20").Exento


        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    'PAGO ANTICIPADO DE VACACIONES POR PROPORCION DE PERIODO NOMINAL '
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Pays a share of the yearly vacation days for the days in this payroll period. The days
        ' come from dbTIPOSINTEGRACION, matched by worker type and seniority year, with
        ' dias_vacaciones spread over 365; no match gives a rate of 0. The same per-day rate is
        ' written to concept 21 as Cap1, and that concept is marked as captured.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS : mCONCEPTOS_ = mCONCEPTOS
            Dim Tr As CLS_TRABAJADORc : Tr = mTRABAJADOR
            Dim Periodo As CLS_PERIODO : Periodo = mPERIODO
            '==========================================
            Dim Anio As Integer
            Dim DiasDel_Mes As Integer = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim DiasConfianza As Integer = 0

            ' One extra day is paid only when all of these hold: the month has 31 days, the period
            ' category starts with Q, it is the month-end period, the worker type starts with C
            ' and the PagoConfianza parameter is on.
            If DiasDel_Mes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Tr.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then DiasConfianza = 1

            ' Completed years plus one. A December hire seen in a January period gives 0 + 1 =
            ' 1.
            Anio = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            'EVALUAR POR TABLA DE TIPOS DE INTEGRACIONES '

            Dim dr5() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & _
                                                            "' AND antiguedad = '" & CStr(Anio) & "'")
            Dim DIAS As Integer = 0
            Dim PrimaVac As Double = 0
            Dim DiasPago As Double : DiasPago = 0

            ' Only the first matching row is read. Seniority is compared as text, and apostrophes
            ' in the worker type are doubled to keep the filter valid.
            If dr5.Length > 0 Then

                DIAS = dr5(0).Item("dias_vacaciones")
                PrimaVac = dr5(0).Item("porcentaje_prima")

                DiasPago = DIAS / 365

            End If

            mCONCEPTOS_.Item("21").Cap1 = DiasPago
            mCONCEPTOS_.Item("21").Capturado = True

            mCONCEPTOS_.Item("20A").Cap1 = DiasPago

            ' Example: 12 vacation days give 12 / 365 ≈ 0.0329 per day. Fifteen DNOM days, 0 DPEND
            ' and the extra day make 16, so with a daily wage of 500 the Total is about 0.0329 ×
            ' 16 × 500 ≈ 263. All of it is taxable.
            mCONCEPTOS_.Item("20A").Total = DiasPago * (mCONCEPTOS_.Item("DNOM").Total + mCONCEPTOS_.Item("DPEND").Total + DiasConfianza) * Tr.SueldoDiario

            mCONCEPTOS_.Item("20A").Exento = 0
            mCONCEPTOS_.Item("20A").Gravado = mCONCEPTOS_.Item("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

End Class
