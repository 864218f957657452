' Computes payroll totals and provisions for one worker in one period. Each public function takes
' the worker, the period and the concept collection, reads and writes the Total of concepts looked
' up by key (and sometimes Cap1 and Capturado), and returns no value. The functions depend on each
' other only through these shared totals: PERC and DEDU must be summed before CHEQ, CHEQ1 and
' TOTA; CHEQ must be ready before the 01A cash split; and DINCAP and DIAS, set by the incapacity
' routine, must be ready before the IMSS, bonus and vacation provisions. Rates and thresholds come
' from the global gPARAMS02 object and from global DataTables of IMSS percentages, employer
' registrations and integration factors. Each calculation except the year-count helper catches any
' exception, shows it in a MessageBox and returns normally, so earlier writes stay in place and
' later steps run on partial totals.
Imports System.Windows.Forms
Imports System.Math

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Resets PERC and then adds the Total of every concept whose trimmed type is "P" and whose
    ''' Totaliza flag is set. The result is left in the collection and is not returned. For example,
    ''' two such concepts of 3000 and 1500 give PERC = 4500.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            '============================================================================================
            'Descripcón.: Calcular el total de percepciones
            '============================================================================================
            With mCONCEPTOS

                '<<<<<< Inicial Totales >>>>>>
                .Item("PERC").Total = 0

                '<<<<<< Sumar totales de percepciones >>>>>>
                For Each CONCEPTO In mCONCEPTOS
                    ' `And` does not short-circuit, so TipoConcepto is trimmed for every concept,
                    ' including those with Totaliza off.
                    If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza Then
                        .Item("PERC").Total += CONCEPTO.Total
                    End If
                Next


            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the perceptions sum, but for type "D" concepts into DEDU. It must run before
    ''' CHEQ and TOTA, which subtract DEDU.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            '============================================================================================
            'Descripcón.: Calcular el total de deducciones
            '============================================================================================
            With mCONCEPTOS

                '<<<<<< Inicial Totales >>>>>>
                .Item("DEDU").Total = 0

                '<<<<<< Sumar totales de deducciones >>>>>>
                For Each CONCEPTO In mCONCEPTOS
                    If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza Then
                        .Item("DEDU").Total += CONCEPTO.Total
                    End If
                Next

            End With
        Catch ex As Exception
            ' The message prefix here differs from the function name, so search by this text when
            ' tracing a reported error.
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay for card or cheque workers is PERC minus DEDU, so both sums must already be current.
    ''' For example, PERC 4500 and DEDU 700 give CHEQ = 3800.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '============================================================================================
            'Descripcón.: Este concepto es la suma de percepciones menos las deducciones.
            '============================================================================================
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '============================================================================================
            'Descripcón.: El concepto CHEQ1 es en dòlares efectivo para pagarle al trabajador. Para
            'esto las percepciones que hay que restar son: anticipos de salarios (51), gasolinas (59)
            'Préstamo a trabajadores (65) y cualquier otro concepto que entre a pasivo y que se quiera
            'manejar en dólares. Entonces el concepto CHEQ1 son las percepciones sin el (51,59,65) y (REDO)
            'si existiera.
            '============================================================================================
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Each of PERC, 51, 59, 65 and REDO must exist in the collection. Example:
                    ' PERC 5000 with 51 = 500, 59 = 200, 65 = 300 and REDO = 0 gives CHEQ1 = 4000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is written into TOTA instead of CHEQ only when the trimmed, upper-cased pay type is
    ''' exactly "EFECTIVO". A worker whose pay type matches none of the three values gets neither
    ''' TOTA nor CHEQ.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '============================================================================================
            'Descripcón.: Este concepto es la suma de percepciones menos las deducciones.
            '============================================================================================
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums Exento over all concepts regardless of type or Totaliza, and overwrites EXEN with that
    ''' sum. An empty collection gives 0.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTotalExentos As Double
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            '============================================================================================
            'Descripcón.: Calcular el total de exentos en el periodo
            '============================================================================================
            mTotalExentos = 0

            '<<<<<< Sumar exentos de los conceptos >>>>>>
            For Each CONCEPTO In mCONCEPTOS
                mTotalExentos += CONCEPTO.Exento
            Next

            mCONCEPTOS.Item("EXEN").Total = mTotalExentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Dim mTotal1, mTotal2, mTotal3 As Double
        Try
            '============================================================================================
            'Descripcón.: Calcular el total de percepciones gravadas (PGR1, PGR2, PGR3) del reglamento de
            'impuestos.
            '============================================================================================
            mTotal1 = 0
            mTotal2 = 0
            mTotal3 = 0
            '<<<<<< Sumar totales de percepciones >>>>>>
            For Each CONCEPTO In mCONCEPTOS
                ' Each concept's Gravado is routed by its Reglamento code. Codes other than 80, 86
                ' and 79 are ignored.
                Select Case CONCEPTO.Reglamento
                    Case 80
                        mTotal1 += CONCEPTO.Gravado
                    Case 86
                        mTotal2 += CONCEPTO.Gravado
                    Case 79
                        mTotal3 += CONCEPTO.Gravado
                End Select
            Next
            ' These totals are overwritten, not added to. fnREGLAMENTO_IMPUESTOS instead adds to
            ' the same three concepts, so calling it after this function stacks on top of these
            ' sums.
            mCONCEPTOS.Item("PGR1").Total = mTotal1
            mCONCEPTOS.Item("PGR2").Total = mTotal2
            mCONCEPTOS.Item("PGR3").Total = mTotal3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Dim mBuscar As String
        Try
            '============================================================================================
            'Descripcón.: Se calculo desde el 1 de enero del 2001
            '============================================================================================

            '<<<<<< Inicial Totales >>>>>>
            mCONCEPTOS.Item("2%SN").Total = 0

            '<<<<<< Sumar totales de percepciones >>>>>>
            For Each CONCEPTO In mCONCEPTOS
                ' The key is wrapped in commas and a comma is put before Conceptos2pSn (blanks
                ' removed), which is searched as a comma-terminated list. For example, ",1," does
                ' not match inside ",51,".
                mBuscar = ("," & CONCEPTO.Clave.Trim & ",")
                ' The test passes only when the key is found (a nonzero position) and the concept
                ' is a nonzero, totalising perception. A concept absent from the parameter list
                ' contributes nothing.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), mBuscar) And CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 And CONCEPTO.Totaliza Then
                    ' Each match adds its Total times the parameter factor. For example, a Total
                    ' of 1000 with a factor of 0.02 would add 20.
                    mCONCEPTOS.Item("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into DINCAP, DIAS and DAUS. These
    ''' must be set before the IMSS provision reads DINCAP and before the aguinaldo and vacation
    ''' provisions read DIAS.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DIAS").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Card and cheque workers get CHEQ zeroed. Every other pay type, not only
                ' "EFECTIVO", gets TOTA zeroed.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasMesInicial As Integer
        Dim mEfectivo As Double
        Dim ManuStat, mUSD As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    ' DaysInMonth takes the year into account, so a period starting in April gives
                    ' 30.
                    mDiasMesInicial = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                End With
            End With
            With mCONCEPTOS

                mEfectivo = .Item("50").Total
                '<<<<<< Inicializa el ahorro en caso de que tenga asignado >>>>>>
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                    ' With Cap1 set together with Cap2, or without Cap3, Cap1 is converted at
                    ' TipoCambio (Cap1 100 at 20 gives 2000). Otherwise Cap3 is taken as is. In
                    ' either case half of the result becomes mUSD, 1000 in that example.
                    If .Item("01A").Cap1 <> 0 AndAlso (.Item("01A").Cap2 <> 0 OrElse .Item("01A").Cap3 = 0) Then

                        .Item("01A").Total = (.Item("01A").Cap1 * gPARAMS02.TipoCambio)
                        mUSD = .Item("01A").Total / 2
                    Else
                        ' When Cap2 is the only capture set, neither branch assigns anything.
                        ' 01A.Total keeps its previous value and mUSD stays 0.
                        If .Item("01A").Cap3 <> 0 Then

                            .Item("01A").Total = (.Item("01A").Cap3)
                            mUSD = .Item("01A").Total / 2
                        End If
                    End If

                    ' For 61 the first nonzero capture wins, in the order Cap1, Cap2, Cap3. Only
                    ' when all three are zero is the amount derived from mUSD.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    Else
                        If .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        Else
                            If .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' Example: mUSD 1000 and 65A 150 give 61 = 850. If 01A had Cap2
                                ' alone, mUSD is still 0 here and 61 becomes minus 65A.
                                .Item("61").Total = mUSD - .Item("65A").Total
                                ' Writing the derived amount back into Cap1 and marking it
                                ' captured makes later runs take the Cap1 branch, so the value is
                                ' kept unless Cap1 is cleared. A derived total of 0 leaves Cap1 at
                                ' 0, so the next run derives the amount again.
                                .Item("61").Cap1 = .Item("61").Total : .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)

                            End If
                        End If
                    End If

                    ' CHEQ must already be computed. Cap1 keeps the captured amount and each run
                    ' subtracts CHEQ from it into Total.
                    If .Item("50").Cap1 <> 0 Then
                        ' Only the Cap1 path and the derived path subtract CHEQ and register an
                        ' incidence for the worker. Cap2 and Cap3 are used as they are.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total : .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    Else
                        If .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        Else
                            If .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' 50 is seeded from 61's final Total. Example: 61 = 850 and CHEQ =
                                ' 300 give 50 Cap1 = 850 and Total = 550. Cap1 then persists, so
                                ' later runs take the Cap1 branch.
                                .Item("50").Cap1 = .Item("61").Total
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total : .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                For Each CONCEPTO In mCONCEPTOS
                    If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) Then
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasIMSS, mDiasIncap, mDIMSS_PEND As Integer
        Dim mRowConceptos() As DataRow
        Dim mRowConcepto As DataRow
        Dim mEyM, mEyMEx, mPyPP, mGMED, mRT, mPRT, mAdicional As Double
        Dim mPIG, mPIV, mIVa, mIVaFCV, mGMD, mGMDF, mMINDF, mINFONDF As Double
        Dim mCFP, mCPP, mPDP, mCRPP, mIVP, mGuar, mCVP, mRet As Double
        Try
            ' Every IMSS term multiplies a daily base by a day count and by a rate read as a
            ' percentage (divided by 100). PIMSP is the sum of eight such terms, and PROIV and
            ' PROCV also store two of them on their own.
            With mCONCEPTOS

                mMINDF = gPARAMS02.SalarioMinimoDf
                ' Both thresholds scale with the minimum wage. A minimum of 100 gives mINFONDF =
                ' 2500 and mGMDF = 300.
                mINFONDF = mMINDF * 25
                mGMDF = mMINDF * 3

                '<<<<<<<<<<<< 1er. Prueba de cálculo de provision >>>>>>>>>>>
                mDiasIMSS = mPERIODO.Dias


                ' Takes rows dated up to the period's final date, newest first, so row 0 is the
                ' rate set in force for the period. With no rows, every rate stays
                ' 0.
                mRowConceptos = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                ' With no matching rows the rates stay at their default of 0, so every rate-based
                ' term below comes out 0.
                If mRowConceptos.Length > 0 Then

                    mRowConcepto = mRowConceptos(0)

                    ' Only retiro, cvp and APINF are guarded against DBNull. A null in any of
                    ' these earlier columns throws, the catch fires, and PROIV, PROCV and PIMSP
                    ' are not written.
                    mCFP = mRowConcepto.Item("cfp")
                    mCPP = mRowConcepto.Item("cpp")
                    mPDP = mRowConcepto.Item("pdp")
                    mCRPP = mRowConcepto.Item("crpp")
                    mIVP = mRowConcepto.Item("ivp")
                    mGuar = mRowConcepto.Item("guard")
                    mIVaFCV = mRowConcepto.Item("ivst")
                    mRet = IIf(Not IsDBNull(mRowConcepto.Item("retiro")), mRowConcepto.Item("retiro"), 0)
                    mCVP = IIf(Not IsDBNull(mRowConcepto.Item("cvp")), mRowConcepto.Item("cvp"), 0)
                    mAdicional = IIf(Not IsDBNull(mRowConcepto.Item("APINF")), mRowConcepto.Item("APINF"), 0)

                End If

                ' Because this is 0, the terms that subtract pending days reduce only by
                ' incapacity days.
                mDIMSS_PEND = 0
                ' This reads DINCAP, so c_NO_CALCULADO_INCAPACITADO must already have run for this
                ' worker.
                mDiasIncap = .Item("DINCAP").Total

                ' The risk rate is taken from the first registration row for the worker's key.
                ' With no row, the work-risk term is 0.
                mRowConceptos = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If mRowConceptos.Length > 0 Then

                    mRowConcepto = mRowConceptos(0)

                    '<<<<<<<  Calculo de provision de riesgo de trabajo  >>>>>>

                    mRT = mRowConcepto.Item("RIESGO_TRABAJO")
                Else
                    mRT = 0
                End If

                '<<<<<<<  Calculo de cuota fija de enfermedad y maternidad  >>>>>>>>>>

                mEyM = ((mMINDF * (mDiasIMSS - mDiasIncap)) * (mCFP / 100))

                '<<<<<<<  Calculo de provision de excedente de prestaciones  >>>>>>>>>>

                If mTRABAJADOR.SueldoIntegrado > mGMDF Then
                    ' The excess term applies only to salary above mGMDF. Example: salary 500,
                    ' mGMDF 300, 15 days, no incapacity and a cpp of 1.1 give (200 × 15) × 0.011 =
                    ' 33.
                    mEyMEx = ((mTRABAJADOR.SueldoIntegrado - mGMDF) * (mDiasIMSS - mDiasIncap)) * (mCPP / 100)
                Else
                    mEyMEx = 0
                End If

                '<<<<<<<  Calculo de provision de prestaciones en especie y en dinero  >>>>>>>

                mPyPP = (mTRABAJADOR.SueldoIntegrado * (mDiasIMSS - mDiasIncap)) * (mPDP / 100)

                '<<<<<<<  Calculo de provision de guarderias y prestaciones sociales  >>>>>>>

                mGMED = (mTRABAJADOR.SueldoIntegrado * (mDiasIMSS - mDiasIncap)) * (mCRPP / 100)

                '<<<<<<<  Calculo de provision de riesgo de trabajo  >>>>>>>

                mPRT = (mTRABAJADOR.SueldoIntegrado * (mDiasIMSS - (mDiasIncap + mDIMSS_PEND))) * (mRT / 100)

                '<<<<<<<  Calculo de provision de invalidez y vida  >>>>>>>
                If mTRABAJADOR.SueldoIntegrado >= mINFONDF Then

                    ' At or above mINFONDF the base switches from the salary to mMINDF times the
                    ' ivst factor, which caps the base for high salaries. PROCV uses the same
                    ' switch below.
                    mIVa = ((mMINDF * mIVaFCV) * (mDiasIMSS - (mDiasIncap + mDIMSS_PEND))) * (mIVP / 100)
                Else
                    mIVa = ((mTRABAJADOR.SueldoIntegrado * (mDiasIMSS - (mDiasIncap + mDIMSS_PEND))) * (mIVP / 100))
                End If

                '<<<<<<< Calculo de provision de guarderias >>>>>>>>

                mGMD = ((mTRABAJADOR.SueldoIntegrado * (mDiasIMSS - (mDiasIncap + mDIMSS_PEND))) * (mGuar / 100))

                ' Uses the same threshold as invalidity and life, so the two always switch base
                ' together.
                If mTRABAJADOR.SueldoIntegrado >= mINFONDF Then
                    '<<<<<<<<<<<<< Calculo de retiro y CV >>>>>>>>>>>>>
                    mPIV = ((mMINDF * mIVaFCV) * (mDiasIMSS - (mDiasIncap + mDIMSS_PEND))) * (mCVP / 100)

                    '<<<<<<<<<<<<< Calculo de provision de infonavit >>>>>>>>>>>>>
                    mPIG = ((mMINDF * mIVaFCV) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)) * (mAdicional / 100)
                Else
                    '<<<<<<<<<<<<< Calculo de retiro y CV >>>>>>>>>>>>>
                    mPIV = ((mTRABAJADOR.SueldoIntegrado) * (mDiasIMSS - (mDiasIncap + mDIMSS_PEND))) * (mCVP / 100) 'SE LES PUSO LO DE SUELDO INTEGRADO

                    '<<<<<<<<<<<<< Calculo de provision de infonavit >>>>>>>>>>>>>
                    mPIG = ((mTRABAJADOR.SueldoIntegrado) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)) * (mAdicional / 100)

                End If

                '<<<<<<<  Invalidez y vida  >>>>>>>
                .Item("PROIV").Total = mIVa

                '<<<<<<<  CV  >>>>>>>
                .Item("PROCV").Total = mPIV

                '<<<<<<<  Total, suma de las provisiones de IMSS  >>>>>>>
                .Item("PIMSP").Total = mEyM + mEyMEx + mPyPP + mGMED + mPRT + mIVa + mGMD + mPIV
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Multiplies the integrated salary by all period days and a fixed 0.05, since incapacity days
    ''' are held at 0. Example: salary 500 over 15 days gives 375.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDias, mDiasIncap As Integer
        Try
            With mTRABAJADOR
                mDias = mPERIODO.Dias
                mDiasIncap = 0
                mCONCEPTOS.Item("PINFP").Total = (.SueldoIntegrado * (mDias - mDiasIncap)) * (0.05)
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAntiguedad As Integer
        Dim mDiasAguinaldo As Integer
        Dim mPrAg As Double
        Dim mRowConceptos() As DataRow
        Try
            With mCONCEPTOS
                '<<<<<<<<<<<< Obtenemos los días de aguinaldo >>>>>>>>>>>
                mAntiguedad = fnANIOS_COMPLETOS(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Seniority counts the year in progress, so a worker with 3 completed years looks
                ' up antiguedad 4. Both keys are compared as text in the filter.
                mRowConceptos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
                ' With no matching factor row, mPrAg keeps its default of 0 and PROAG is written
                ' as 0.
                If mRowConceptos.Length > 0 Then
                    mDiasAguinaldo = mRowConceptos(0)("dias_aguinaldo")
                    ' The annual bonus days are prorated over the days in DVIG, DIAS and DPEND.
                    ' Example: 15 days of bonus, 15 days and a daily wage of 400 give 15/365 × 15
                    ' × 400 ≈ 246.58.
                    mPrAg = (mDiasAguinaldo / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                '<<<<<<<<<<<< Calculamos la provisión (mPrAg) >>>>>>>>>>>
                .Item("PROAG").Total = mPrAg
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAntiguedad As Integer
        Dim mDiasVac As Integer
        Dim mPrima, mPrVa As Double
        Dim mRowConceptos() As DataRow
        Try
            With mCONCEPTOS
                '<<<<<<<<<<<< Obtenemos los días de vacaciones y la prima >>>>>>>>>>>

                mAntiguedad = fnANIOS_COMPLETOS(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Uses the same factor lookup and seniority rule as the aguinaldo provision.
                mRowConceptos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
                If mRowConceptos.Length > 0 Then

                    mDiasVac = mRowConceptos(0)("dias_vacaciones")
                    mPrima = mRowConceptos(0)("porcentaje_prima")
                    ' Example: 12 vacation days, 15 days, a daily wage of 400 and a prima of 25
                    ' give 197.26 × 0.25 ≈ 49.32. With no factor row, PROPV is 0.
                    mPrVa = (((mDiasVac / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (mPrima / 100))

                End If
                '<<<<<<<<<<<< Calculamos la provisión (mPrVa) >>>>>>>>>>>
                .Item("PROPV").Total = mPrVa
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAntiguedad As Integer
        Dim mDiasVac As Integer
        Dim mProVa As Double
        Dim mRowConceptos() As DataRow
        Try
            With mCONCEPTOS
                '<<<<<<<<<<<< Obtenemos los días de vacaciones >>>>>>>>>>>
                mAntiguedad = fnANIOS_COMPLETOS(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                mRowConceptos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
                If mRowConceptos.Length > 0 Then
                    mDiasVac = mRowConceptos(0)("dias_vacaciones")
                    ' This is the vacation prorating of the prima provision without the
                    ' percentage. With 12 days, 15 days and a wage of 400 it gives about 197.26.
                    mProVa = (mDiasVac / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                '<<<<<<<<<<<< Calculamos la provisión (mProVa) >>>>>>>>>>>
                .Item("PROVAC").Total = mProVa
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROVAC_PROVISION_VACACIONES_ : " & ex.Message)
        End Try
    End Function

#Region "FUNCIONES PRIVADAS (AYUDA PARA CALCULAR) "
    ''' <summary>
    ''' Counts completed years between two dates. If mHasta is before mDesde, the negative DateDiff
    ''' result is returned unadjusted.
    ''' </summary>
    Private Function fnANIOS_COMPLETOS(ByVal mDesde As Date, ByVal mHasta As Date) As Integer
        ' DateDiff by year counts calendar-year boundaries crossed, not elapsed years.
        Dim mAnios As Integer = CInt(DateDiff(DateInterval.Year, mDesde, mHasta))
        ' A start late in one year and an end early in the next gives DateDiff 1, but adding one
        ' year passes the end, so the result drops to 0 completed years.
        If mAnios > 0 AndAlso mDesde.AddYears(mAnios) > mHasta Then mAnios -= 1
        Return mAnios
    End Function
    ''' <summary>
    ''' Adds the taxable part, Total minus Exento, of one concept to PGR1, PGR2 or PGR3 according to
    ''' its Reglamento code. Because it adds, the target totals must be reset or freshly computed
    ''' before the first call.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80 '<<<<<< PGR1
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86 '<<<<<< PGR2
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79 '<<<<<< PGR3
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select

            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


#End Region

End Class
