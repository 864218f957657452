' Payroll calculation for one worker: ProcesarCalculoNomina runs a fixed chain of steps that read
' and write the Total, Cap1–Cap3, Exento and Gravado fields of entries in the shared mCONCEPTOS
' collection, looked up by concept key. Later steps read totals left by earlier ones, so the call
' order is a dependency: EXEN must exist before the deductible split, and PERC and DEDU before the
' net is placed on a payment method. Rates, factors and concept lists come from the global
' gPARAMS02. Each method shown here catches its own exceptions and reports them in a MessageBox,
' so one failing step does not stop the steps after it.
Imports System.Windows.Forms

Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO


#Region "IMPUESTOS"

    ' <summary>
    ' 57. CHEQUE O TARJETA (BASICO+EXTRAS)
    ' </summary>
    ' <param name="mTRABAJADOR"></param>
    ' <param name="mPERIODO"></param>
    ' <param name="mCONCEPTOS"></param>
    ' <returns></returns>
    ' <remarks></remarks>

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is whatever PERC and DEDU hold at call time, so both must already be
                ' computed; ProcesarCalculoNomina calls c_PERC_PERCEPCIONES_ and
                ' c_DEDU_DEDUCCIONES_ immediately before this.
                Dim NETO As Double = .Item("PERC").Total - .Item("DEDU").Total

                'NO CALCULA D59
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' TipoPago is trimmed and upper-cased, so " tarjeta " matches. At most one of the
                ' three payment totals receives the net. For example, PERC 10000 and DEDU 1500
                ' with TipoPago "Cheque" give CHEQ 8500, with TARJ and TOTA at 0. Any other
                ' TipoPago leaves all three at zero.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETO
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "IMFONAVIT"

#End Region


#Region "EXENTOS - NO GRAVADOS"
    ' <summary>
    ' 61. NO GRAVADO = 18. PERCEPCION EXENTA SEM 18
    ' </summary>
    ' <param name="mTRABAJADOR"></param>
    ' <param name="mPERIODO"></param>
    ' <param name="mCONCEPTOS"></param>
    ' <returns></returns>
    ' <remarks></remarks>

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The loop adds Exento for every entry in the collection, whatever its type, so
            ' concepts whose Exento is not reset contribute here as well.
            Dim TOTAL As Double = 0
            For Each con As CLS_CONCEPTO In mCONCEPTOS
                TOTAL = TOTAL + con.Exento
            Next

            ' The total is overwritten rather than accumulated, so repeated runs in one
            ' calculation do not double it.
            mCONCEPTOS.Item("EXEN").Total = TOTAL
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function


    ' <summary>
    ' 64. DEDUCIBLES (INGRESOS QUE SE UTILIZAN PARA CALCULAR SUBSIDIO/ISPT)
    ' </summary>
    ' <param name="mTRABAJADOR"></param>
    ' <param name="mPERIODO"></param>
    ' <param name="mCONCEPTOS"></param>
    ' <returns></returns>
    ' <remarks></remarks>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' When FactorSubcidio is zero, EXDED and EXNDE keep their previous totals
                ' untouched.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' The parameter is a percentage. For example, FactorSubcidio 30 and EXEN 1000
                    ' give EXDED 300 and EXNDE 700, so the two parts always add back to EXEN.
                    Dim FACTOR As Double = gPARAMS02.FactorSubcidio / 100

                    Dim EXDED As Double = .Item("EXEN").Total * FACTOR
                    Dim EXNDE As Double = .Item("EXEN").Total - EXDED

                    .Item("EXDED").Total = EXDED
                    .Item("EXNDE").Total = EXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "GRAVADOS"

    ' <summary>
    ' 65. PERCEPCION GRAVADA NOMINA
    ' </summary>
    ' <param name="mTRABAJADOR"></param>
    ' <param name="mPERIODO"></param>
    ' <param name="mCONCEPTOS"></param>
    ' <returns></returns>
    ' <remarks></remarks>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Gravado is split into three buckets by Reglamento: 80 goes to PGR1, 86 to PGR2 and
            ' 79 to PGR3. Concepts with any other Reglamento are ignored.
            Dim GRAVADO1 As Double = 0
            Dim GRAVADO2 As Double = 0
            Dim GRAVADO3 As Double = 0

            For Each con As CLS_CONCEPTO In mCONCEPTOS
                Select Case con.Reglamento
                    Case 80
                        GRAVADO1 += con.Gravado
                    Case 86
                        GRAVADO2 += con.Gravado
                    Case 79
                        GRAVADO3 += con.Gravado
                End Select
            Next

            ' All three totals are assigned, not added to, which replaces anything
            ' fnREGLAMENTO_IMPUESTOS had accumulated into the same entries.
            mCONCEPTOS.Item("PGR1").Total = GRAVADO1
            mCONCEPTOS.Item("PGR2").Total = GRAVADO2
            mCONCEPTOS.Item("PGR3").Total = GRAVADO3


        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    ' <summary>
    ' Calcula el 2% Sobre todos los conceptos que estan en los parametros = TT_2%SN (CONCEPTOS 2%SN) 
    ' </summary>
    ' <param name="mTRABAJADOR"></param>
    ' <param name="mPERIODO"></param>
    ' <param name="mCONCEPTOS"></param>
    ' <returns></returns>
    ' <remarks></remarks>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reset first because the loop below only adds with +=; without it, a second run would
            ' stack on the previous result.
            mCONCEPTOS.Item("2%SN").Total = 0
            Dim Clave As String

            For Each con As CLS_CONCEPTO In mCONCEPTOS
                Clave = "," & con.Clave.Trim & ","
                ' The key and the list (spaces removed) are both wrapped in commas, so a key is
                ' found only as a whole entry: "1" does not match "11", and the last entry needs
                ' no comma of its own. Only perceptions (P) with a nonzero total and Totaliza set
                ' are counted.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", Clave) And con.TipoConcepto.Trim = "P" And con.Total <> 0 And con.Totaliza = True Then
                    ' Each matching concept adds its Total times _2PorcientoSobreNomina, applied
                    ' as stored. For example, totals 5000 and 3000 with a parameter of 0.02 add
                    ' 160. InStr yields a position that is nonzero when found, and And evaluates
                    ' every condition without short-circuiting.
                    mCONCEPTOS.Item("2%SN").Total += (con.Total * gPARAMS02._2PorcientoSobreNomina)
                Else
                    'nada 0 - es cuando no encuentre el concepto en la tabla de parametros
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Validar"
    ''' <summary>
    ''' Used when the worker's CalcularNomina is off: it copies the worker's incapacity, vacation
    ''' and absence day counts into DINCAP, DVAC and DAUS, and clears a payment total without
    ''' computing any perception.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Both card and cheque clear CHEQ; every other payment type clears TOTA. TARJ is not
            ' set in this method.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


#End Region


#Region "Incidencias"
#Region "Meses"
#End Region
#Region "Quincenas"
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' When 01A has no nonzero capture at all, nothing in 01A, 61 or 50 is changed.
            With mCONCEPTOS
                Dim SUELDO_EXTRANJERO As Double = 0

                ' A nonzero Cap2 or Cap3 is taken as the 01A total as is.
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3.
                    ' SUELDO_EXTRANJERO is always half of the resulting 01A total.
                    If .Item("01A").Cap1 <> 0 Then
                        ' Cap1 is multiplied by TipoCambio. Cap2 and Cap3 below are taken without
                        ' conversion.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        ' For example, Cap1 1000 with TipoCambio 17 gives an 01A total of 17000
                        ' and SUELDO_EXTRANJERO 8500.
                        SUELDO_EXTRANJERO = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                        SUELDO_EXTRANJERO = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        SUELDO_EXTRANJERO = .Item("01A").Total / 2
                    End If

                    ' A captured 61 is kept as is; only when none of its captures is nonzero is it
                    ' derived from half of 01A.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' For example, 8500 - 1500 (65A) = 7000. This uses whatever 65A total is
                        ' in the collection when this method runs.
                        .Item("61").Total = SUELDO_EXTRANJERO - .Item("65A").Total
                        ' Writing the derived amount into Cap1 and marking it captured makes the
                        ' next run take the Cap1 branch above, keeping this value instead of
                        ' deriving it again. InsertIncidencia is then called with the worker's
                        ' Clave.
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If


                    ' A captured Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ
                    ' from it into Total.
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ' Cap2 and Cap3 are taken as the 50 total directly, with no CHEQ subtraction
                    ' and no InsertIncidencia call, unlike the Cap1 branch.
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With nothing captured, 50 is 61 less CHEQ, e.g. 8500 - 2000 = 6500. 61
                        ' is stored as 50's captured incidence.
                        .Item("50").Cap1 = .Item("61").Total
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    'convertir los dolares en pesos en formato moneda nacional
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function


#End Region
#End Region


#Region "CALCULO DE IETU"

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each con As CLS_CONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, con.Clave.Trim) Then

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

    'Funciones externas
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds one concept's taxable part (Total - Exento) to the PGR bucket for its
            ' Reglamento. For example, Total 1200 and Exento 200 under 86 add 1000 to PGR2. The
            ' buckets are only accumulated here, never reset, so passing the same concept twice
            ' counts it twice.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves deduction totals: captured deductions take their captured amount, and uncaptured
    ''' ones may be recalculated from balances. Only entries whose TipoConcepto is "D" are touched.
    ''' mANUALES and mTIEMPoEXTRA are accepted but not read.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                If concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    ' For a captured deduction, the first nonzero of Cap1, Cap2, Cap3 becomes the
                    ' total; if all three are zero, the total is forced to 0.
                    If concepto.Capturado Then
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If

                    Else 'no se capturo
                        ' An uncaptured deduction changes only when AplicaSaldos is set and the
                        ' concept handles a balance. Then fnCALCULaSALDoCONCEPTo receives the
                        ' concept, the balances and Operacion; ProcesarCalculoNomina passes True
                        ' and "N". Otherwise its Total is left as it was.
                        If AplicaSaldos Then
                            If concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Every deduction, captured or not, ends with zero Exento and Gravado, so a
                    ' later pass of c_EXEN_EXENTOS_NOMINA_ or c_PGR1_PERCEPCION_GRAVADA_ adds
                    ' nothing for it.
                    concepto.Exento = 0
                    concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls before today. If this year's
    ''' anniversary has already passed, that date is returned; otherwise last year's is returned.
    ''' The year of FechaIngreso itself is ignored.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim MES As Integer = FechaIngreso.Month
        Dim DIA As Integer = FechaIngreso.Day
        Dim tmpFECHA As String
        Dim tmpDATE As Date
        Dim tmpDIF As Integer

        'Es un ingreso - 29 de Febrero y no es Bisiesto
        If MES = 2 And DIA = 29 And Date.IsLeapYear(Date.Now.Year) = False Then
            ' A February 29 entry becomes February 28 in a non-leap year. Subtraction binds
            ' tighter than &, so DIA - 1 is computed before the string is built.
            tmpFECHA = DIA - 1 & "/" & MES & "/" & Date.Now.Year.ToString
        Else
            tmpFECHA = DIA & "/" & MES & "/" & Date.Now.Year.ToString
        End If

        ' The day/month/year string is read with that same fixed format, so the result does not
        ' depend on the current culture.
        tmpDATE = DateTime.ParseExact(tmpFECHA, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff counts whole days from the anniversary at midnight to now. An anniversary
        ' falling today gives less than one day, which is 0, so it falls through to last year's
        ' date.
        tmpDIF = DateDiff(DateInterval.Day, tmpDATE, Date.Now)

        If tmpDIF > 0 Then
            Return tmpDATE
        Else
            ' The leap-year test is repeated for the previous year because the February 28
            ' fallback depends on the year actually used. Year - 1 is computed numerically before
            ' & joins it to the string.
            If MES = 2 And DIA = 29 And Date.IsLeapYear(Date.Now.Year - 1) = False Then
                tmpFECHA = DIA - 1 & "/" & MES & "/" & Date.Now.Year - 1
            Else
                tmpFECHA = DIA & "/" & MES & "/" & Date.Now.Year - 1
            End If

            Return DateTime.ParseExact(tmpFECHA, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

    ''' <summary>
    ''' Runs the whole payroll for one worker against mCONCEPTOS, passing the balances, overtime and
    ''' annual collections only to the steps that take them.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' When CalcularNomina is off, only c_NO_CALCULADO_INCAPACITADO runs and no perception
            ' or deduction is calculated.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Eventos especiales
                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Premio mensual

                    .p_19_PRIMA_DOMINICAL_NORMAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PERC_PERCEPCIONES_ runs here and again near the end. The second run makes
                    ' the PERC read by c_CHEQ_NOMINA_ELECTRONICA2_ reflect the totals set by the
                    ' steps in between.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' This order is required: EXEN is summed first, then c_EXEN_DEDUCIBLE_ splits
                    ' it into EXDED and EXNDE, then the taxable buckets are rebuilt.
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions are resolved from captures and balances before tax is computed,
                    ' with balances applied and operation "N".
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' Tabla_Ispt "99" selects d_51_ISPT_, which also receives the annual
                    ' collection; any other value uses d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'SUM(<TT_P>PC_D)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The net is placed on the payment method only after both PERC and DEDU are
                    ' recomputed. Rounding and the 2% on payroll come after it.
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' An exception raised outside the steps' own handlers stops the rest of the sequence.
            ' The concepts keep whatever totals were written up to that point.
            MessageBox.Show("CLS_WELNOMEX.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

End Class
