' Computes one worker's payroll over a shared concept collection that every step reads and writes
' by key, such as "PGR1", "50" or "2%SN". ProcesarCalculoNomina and ProcesarCalculoAguinaldo run
' the steps in a fixed order: day counters, perceptions, exemptions, taxable buckets, tax,
' deductions, provisions, totals, net-pay split, then the payroll-tax accrual. Later steps read
' totals written by earlier ones, so moving a call changes the results. The global gPARAMS02
' supplies the concept lists, rates, exchange rate and operation mode. Each shown step catches its
' own exceptions and reports them in a MessageBox instead of rethrowing.
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO

#Region "CALCULA PERCEPCION DE IMPUESTOS"

    '---------------------------------------------------
    ' CALCULA LA PERCEPCION GRAVADA Y SUS ESPECIALES
    '---------------------------------------------------
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rebuilds the three taxable buckets from scratch, so it must run after the exemption
        ' steps have set each concept's Gravado. The totals are assigned, not added, so running it
        ' twice gives the same result.
        Try

            Dim mTot_PGR1 As Double = 0
            Dim mTot_PGR2 As Double = 0
            Dim mTot_PGR3 As Double = 0

            ' Reglamento holds a character code, so the cases compare against AscW. Concepts with
            ' any code other than P, V or O add to no bucket.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case AscW("P"c)
                        mTot_PGR1 += mCONCEPTO.Gravado
                    Case AscW("V"c)
                        mTot_PGR2 += mCONCEPTO.Gravado
                    Case AscW("O"c)
                        mTot_PGR3 += mCONCEPTO.Gravado
                End Select
            Next
            ' Only the bucket totals are written. An accumulator left at zero still clears that
            ' bucket.
            mCONCEPTOS("PGR1").Total = mTot_PGR1
            mCONCEPTOS("PGR2").Total = mTot_PGR2
            mCONCEPTOS("PGR3").Total = mTot_PGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CALCULO DE 2%SOBRE NOMINA"
    '-----------------------------------------------------------
    ' CALCULA DOS POR CIENTO SOBRE NOMINA DE NO TOTALIZABLES
    '-----------------------------------------------------------
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The total is reset first and then accumulated, so each run recomputes it. A concept
        ' counts only when all four tests hold: its key is in the configured list, its type is
        ' "P", its Total is nonzero and Totaliza is set.
        Dim mCLAVE As String
        Dim gEsPercepcionEspecialDOS As Boolean
        Try
            mCONCEPTOS("2%SN").Total = 0
            ' CALCULA DOS POR CIENTO SOBRE NOMINA
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The trailing comma closes the key against the comma-separated list. For example,
                ' a list "01,13," with key "01 " becomes "01,", which is found at position 1.
                ' InStr returns 0 when the key is absent, which makes the whole condition false.
                mCLAVE = (mCONCEPTO.Clave.Trim() & ",")

                gEsPercepcionEspecialDOS = InStr(gPARAMS02.Conceptos2pSn, mCLAVE) And (mCONCEPTO.TipoConcepto.Trim() = "P") And (mCONCEPTO.Total <> 0) And (mCONCEPTO.Totaliza)

                If gEsPercepcionEspecialDOS Then
                    ' The amount is concept Total times the configured rate. For example, a 5000
                    ' total with a rate of 0.02 adds 100. This runs after the net-pay totals in
                    ' both processes, so it does not change the worker's net.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina                        '<--- Percepcion Especial de 2% sobre Nomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs when CalcularNomina is false. It writes only the informational day counters and clears
    ''' one of the two net-pay concepts, chosen by payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '--- CONCEPTOS informativos para mostrar en el recibo ---
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' The payment type is trimmed and upper-cased, so " tarjeta" and "Cheque" both take
            ' the first branch. Any other value, including an empty one, takes the Else branch and
            ' clears TOTA instead of CHEQ.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only acts when concept 01A has at least one capture. It then fills concepts 61 and 50 from
    ''' their own captures, or derives them and marks them as captured with an incidence for the
    ''' worker.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pTRABAJADOR = mTRABAJADOR
            Dim pPERIODO = mPERIODO
            Dim pCONCEPTOS = mCONCEPTOS
            Dim DiasMes As Integer
            Dim TOTAL_01A As Double
            Dim SUELDO_MENSUAL As Double

            DiasMes = DateTime.DaysInMonth(Year(pPERIODO.FechaInicial), Month(pPERIODO.FechaInicial))

            TOTAL_01A = pCONCEPTOS("50").Total

            '==> SE EVALUA LA CAPTURA DE CALCULO 
            If pCONCEPTOS("01A").Cap1 <> 0 Or pCONCEPTOS("01A").Cap2 <> 0 Or pCONCEPTOS("01A").Cap3 <> 0 Then

                '--- TOMA EL SUELDO POR EL TIPO DE CAMBIO ---
                If pCONCEPTOS("01A").Cap1 <> 0 Then
                    ' Cap1 is taken as a foreign amount and converted with the configured exchange
                    ' rate. Cap3 is used as is. Either way, half the total becomes SUELDO_MENSUAL.
                    ' For example, Cap1 1000 at a rate of 20 gives a Total of 20000 and
                    ' SUELDO_MENSUAL of 10000.
                    pCONCEPTOS("01A").Total = pCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    SUELDO_MENSUAL = pCONCEPTOS("01A").Total / 2
                ElseIf pCONCEPTOS("01A").Cap3 <> 0 Then
                    pCONCEPTOS("01A").Total = pCONCEPTOS("01A").Cap3
                    SUELDO_MENSUAL = pCONCEPTOS("01A").Total / 2
                End If


                '--- TOMA EN CUENTA EL SUELDO DE CAPTURA ---
                If pCONCEPTOS("61").Cap1 <> 0 Then
                    pCONCEPTOS("61").Total = pCONCEPTOS("61").Cap1
                ElseIf pCONCEPTOS("61").Cap2 <> 0 Then
                    pCONCEPTOS("61").Total = pCONCEPTOS("61").Cap2
                ElseIf pCONCEPTOS("61").Cap3 <> 0 Then
                    pCONCEPTOS("61").Total = pCONCEPTOS("61").Cap3
                Else
                    ' Continuing the example, a 65A total of 2000 gives 61 a value of 8000. When
                    ' only 01A.Cap2 was set, SUELDO_MENSUAL stays 0 and this evaluates to minus
                    ' the 65A total.
                    pCONCEPTOS("61").Total = SUELDO_MENSUAL - pCONCEPTOS("65A").Total '--- SUELDO EN PESOS MENOS EL ANTICIPO ---
                    ' The derived value is stored back as Cap1 and flagged Capturado. A later run
                    ' then sees it as a capture and takes the Cap1 branch instead of deriving it
                    ' again.
                    pCONCEPTOS("61").Cap1 = pCONCEPTOS("61").Total
                    pCONCEPTOS("61").Capturado = True
                    pCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                '--- SUELDO EN PESOS ---
                If pCONCEPTOS("50").Cap1 <> 0 Then
                    pCONCEPTOS("50").Total = pCONCEPTOS("50").Cap1
                    pCONCEPTOS("50").Capturado = True
                    pCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf pCONCEPTOS("50").Cap2 <> 0 Then
                    pCONCEPTOS("50").Total = pCONCEPTOS("50").Cap2
                ElseIf pCONCEPTOS("50").Cap3 <> 0 Then
                    pCONCEPTOS("50").Total = pCONCEPTOS("50").Cap3
                Else
                    ' Derives concept 50 as the 61 total minus the current CHEQ total. It
                    ' therefore depends on 61 having just been set above and on whatever CHEQ held
                    ' before this call.
                    pCONCEPTOS("50").Cap1 = pCONCEPTOS("61").Total - pCONCEPTOS("CHEQ").Total
                    pCONCEPTOS("50").Total = pCONCEPTOS("50").Cap1
                    pCONCEPTOS("50").Capturado = True
                    pCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTIENE_CONCEPTO_IETU As Boolean
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                mTIENE_CONCEPTO_IETU = InStr(gPARAMS02.ConceptosIETU, (mCONCEPTO.Clave.Trim)) '<- Concepto de solo de administrativos
                If mTIENE_CONCEPTO_IETU Then
                    '1= Si ; 2= No ; 3= No aplica en recibo
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AUXILIARES"

    ''' <summary>
    ''' Adds rather than assigns: the taxable part (Total minus Exento) of one concept goes into the
    ''' bucket chosen by its Reglamento code. Callers must clear the PGR buckets before the first
    ''' call in a pass, or amounts pile up. Concepts with other codes are ignored.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case AscW("P"c)
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case AscW("V"c)
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case AscW("O"c)
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles only concepts whose trimmed, upper-cased type is "D"; every other concept is left
    ''' untouched. Of its parameters, it reads only the concepts, balances, the AplicaSaldos flag
    ''' and Operacion.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim().ToUpper() = "D" Then
                    ' A captured deduction takes its first nonzero capture, or 0 when all three
                    ' are zero. Balances are never applied to captured concepts, so a capture
                    ' overrides the balance-driven amount.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                ' Only uncaptured deductions that manage a balance are passed to
                                ' the balance routine, together with the operation code.
                                ' ProcesarCalculoNomina passes "N".
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Exento and Gravado are cleared for every deduction, captured or not. This
                    ' runs after c_PGR1_PERCEPCION_GRAVADA_ in the ordinary process, so it does
                    ' not change the buckets already computed there.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#Region "FUNCION DE ULTIMO ANIVERSARIO"

    ''' <summary>
    ''' Returns the worker's most recent anniversary of the hire date. If this year's date is
    ''' strictly before today (counted in whole days), it returns that date; otherwise it returns
    ''' last year's date. On the anniversary day itself, the difference is 0, so last year's date is
    ''' returned.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim sFechaUltimoAniversario As String
        Dim dFechaUltimoAniversario As Date
        Dim iUltimoAniversarioEnDias As Integer

        Dim mes As Integer = FechaIngreso.Month
        Dim dias As Integer = FechaIngreso.Day

        ' A Feb 29 hire date is moved to Feb 28 in a non-leap year, because that year has no Feb
        ' 29 to build. The Integer flag is used as a condition, with 1 treated as true.
        Dim esBisiesto As Integer = If((mes = 2 And dias = 29) AndAlso Not DateTime.IsLeapYear(Date.Now.Year), 1, 0)

        If esBisiesto Then
            ' The date is built as a day/month/year string and parsed with Convert.ToDateTime, so
            ' the result depends on the current culture reading that order.
            sFechaUltimoAniversario = (dias - 1) & "/" & mes & "/" & Date.Now.Year.ToString()
        Else
            sFechaUltimoAniversario = dias & "/" & mes & "/" & Date.Now.Year.ToString()
        End If

        dFechaUltimoAniversario = Convert.ToDateTime(sFechaUltimoAniversario)
        ' For example, a hire date of 15 Mar with today 20 Jun gives a positive difference, so
        ' this year's 15 Mar is returned. With today 10 Jan, the difference is negative, so the
        ' previous year's 15 Mar is returned.
        iUltimoAniversarioEnDias = DateDiff(DateInterval.Day, dFechaUltimoAniversario, Date.Now)

        If iUltimoAniversarioEnDias > 0 Then '--> YA PASo EL ANIVERSARIO
            Return dFechaUltimoAniversario
        Else '--> AUN NO PASA EL ANIVERSARIO
            ' Same Feb 29 adjustment, checked against the previous year because that is the year
            ' now being built.
            If (mes = 2 And dias = 29) AndAlso Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                esBisiesto = 1
            Else
                esBisiesto = 0
            End If
            If esBisiesto Then
                sFechaUltimoAniversario = (dias - 1) & "/" & mes & "/" & (Date.Now.Year - 1)
            Else
                sFechaUltimoAniversario = dias & "/" & mes & "/" & (Date.Now.Year - 1)
            End If
            dFechaUltimoAniversario = Convert.ToDateTime(sFechaUltimoAniversario)
            Return dFechaUltimoAniversario
        End If

    End Function

#End Region
#End Region

#Region "CALCULA LA NOMINA ORDINARIA"

    ''' <summary>
    ''' Runs the full ordinary payroll for one worker when CalcularNomina is set. Otherwise it only
    ''' fills the informational day counters. Step order matters because each step reads totals left
    ''' by the ones before it.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            '--------------------------------------------------
            '----- [PROCESO DE CALCULO DE LA NOMINA LEGAL] ----
            '--------------------------------------------------
            If mTRABAJADOR.CalcularNomina Then

                ' The day counters run first so that salary and every perception step below can
                ' use the days worked, absent, on leave or incapacitated.
                With Me
                    '-- AUXILIARES 
                    .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '--- CALCULO DE PERCEPCIONES ---
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' Only when the first character of Modo_Operacion is "A" do the individual
                    ' perceptions run. In any other mode, the only perception calculated is salary
                    ' (p_01).
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then '<-- NORMAL
                        .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                        .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
                    End If

                    ' Perception totals are computed here before exemptions and taxes, and again
                    ' near the end, after deductions and provisions have run.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The taxable buckets are built from each concept's Gravado, so they must
                    ' follow the two exemption steps above.
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '--------------------------------------------------
                    '-- 0 = CALCULA APLICACION DE SALDOS DE PRESTAMOS
                    '--------------------------------------------------
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    '--- CALCULO DEL IMPUESTO ---
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' These tax adjustments run in both modes, after the base tax is set and
                    ' before the deductions, which read it.
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    '------------------------------
                    ' CALCULOS DE DEDUCCIONES
                    '------------------------------
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then '<-- NORMAL
                        .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                        .d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' Employer provisions are computed only in mode "A", after the deductions.
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Recomputing perceptions and deductions here captures every change made
                    ' above. The net-pay split then reads these totals.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then '<-- NORMAL
                        ' Rounding and the payroll-tax accrual run last and only in mode "A". The
                        ' accrual reads concept totals after the net split has been made.
                        .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                End With
            Else
                '-- NO_CALCULADO_INCAPACITADO
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_SYVILIA.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "CALCULA AGUINALDO"

    ''' <summary>
    ''' Runs the year-end bonus payroll. It uses a shorter chain than the ordinary run: the bonus
    ''' itself, exemptions, taxable buckets, regulation-86 adjustment, annual tax adjustment and
    ''' alimony. It then computes totals and the net split. There is no mode check, so the accrual
    ''' at the end always runs.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            '------------------------------------------------------------------------
            '----- [PROCESO DE CALCULO DE LA NOMINA DE AGUINALDO LEGAL] ----
            '-----------------------------------------------------------------------
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    ' The bonus is the only perception calculated here. It receives the annual
                    ' concepts, and the annual tax adjustment below also receives them.
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The annual tax adjustment replaces the period tax routines of the ordinary
                    ' run, and it follows the taxable buckets it depends on.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The payroll-tax accrual runs after the net split, as in the ordinary run,
                    ' but here without requiring mode "A".
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                '-- NO_CALCULADO_INCAPACITADO
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_SYVILIA.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
#End Region


End Class
