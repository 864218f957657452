' Computes one worker's payroll for a period by running a fixed sequence of concept steps over a
' shared CLS_COLLECTION_CONCEPTOS. Each step reads and writes the Total, Cap1-Cap3, Exento and
' Gravado fields of concepts looked up by code, such as "PERC", "DEDU", "CHEQ" and "TOTA".
' ProcesarCalculoNomina and ProcesarCalculoAguinaldo are the I_FORMULARIO entry points: they
' compute days and perceptions, then the summary totals, then deductions and employer provisions,
' and finish by splitting net pay between the cheque/card concept and the cash concept before
' adding the 2%SN concept. Later steps read totals written by earlier ones, so the call order
' inside those two methods is part of the result. Every step catches its own exceptions and
' reports them in a message box, so a failure stops only that step, possibly after partial writes,
' and the sequence continues.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_COMUN
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_WINDOWS
Imports LORVAVEX.ESPIRIT.MOD_PROPIEDADES
Imports System.Windows.Forms
Imports LORVAVEX.DATOS

Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO

#Region " EMPRESA "


#Region "   <<<<<---     MODULOS DE CALCULOS         ---->>>>>  "

    ''' <summary>
    ''' Sets the net-pay concepts. A captured CHEQ keeps its first nonzero captured amount, trying
    ''' Cap1, then Cap2, then Cap3. An uncaptured CHEQ is filled from PERC minus DEDU according to
    ''' the worker's pay type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("CHEQ").Capturado Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ' Reached only when Cap1, Cap2 and Cap3 are all zero, so a captured CHEQ with
                    ' no amount ends with Total 0.
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                Else
                    ' TipoPago is trimmed and upper-cased before comparing, so " tarjeta" matches;
                    ' a TipoPago of Nothing throws on Trim and ends in the message box. Pay types
                    ' other than the four listed leave both CHEQ and TOTA untouched.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Or UCase(mTRABAJADOR.TipoPago.Trim) = "PREPAGO" Then
                        ' The net goes to CHEQ and TOTA is zeroed so the net is held in only one
                        ' concept; e.g. PERC 5000 and DEDU 1200 on TARJETA give CHEQ 3800 and TOTA
                        ' 0.
                        mCONCEPTOS.Item("CHEQ").Total = (mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total)
                        mCONCEPTOS.Item("TOTA").Total = 0
                    ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        ' Mirror case for cash: TOTA receives the net and CHEQ is zeroed, e.g.
                        ' PERC 5000 and DEDU 1200 give TOTA 3800.
                        mCONCEPTOS.Item("TOTA").Total = (mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total)
                        mCONCEPTOS.Item("CHEQ").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For TARJETA or CHEQUE only, CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and REDO
        ' rather than minus DEDU; e.g. PERC 8000 with 51 = 900, 59 = 200, 65 = 100 and REDO = 0
        ' gives 6800. Other pay types leave CHEQ1 as it was.
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ1").Total = mCONCEPTOS.Item("PERC").Total - (mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("59").Total + mCONCEPTOS.Item("65").Total + mCONCEPTOS.Item("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cash counterpart of c_CHEQ_NOMINA_ELECTRONICA_: a captured TOTA takes its first nonzero
        ' Cap1, Cap2 or Cap3, or 0 when all are zero. It never touches CHEQ.
        Try
            With mCONCEPTOS
                If .Item("TOTA").Capturado Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                Else
                    ' Here PREPAGO puts the net into TOTA, while c_CHEQ_NOMINA_ELECTRONICA_ puts
                    ' PREPAGO's net into CHEQ and zeroes TOTA, so the result for PREPAGO depends
                    ' on which of the two runs last.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Or UCase(mTRABAJADOR.TipoPago.Trim) = "PREPAGO" Then
                        mCONCEPTOS.Item("TOTA").Total = (mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the Exento field of every concept in the collection and assigns the sum to EXEN's
        ' Total. Because the total is assigned rather than added, running the step again gives the
        ' same figure as long as the Exento fields are unchanged.
        Try
                    Dim Exento As Double = 0
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                Exento += Concepto.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = Exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
                    ' Buckets each concept's Gravado by Reglamento: 80 goes to PGR1, 86 to PGR2
                    ' and 79 to PGR3, and any other value is counted nowhere. E.g. Gravado 700
                    ' under 80 and 300 under 86 give PGR1 700, PGR2 300 and PGR3 0. The three
                    ' totals are assigned, not added, so whatever the buckets held before is
                    ' replaced.
                    Dim PGR1 As Double = 0
            Dim PGR2 As Double = 0
            Dim PGR3 As Double = 0
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                Select Case Concepto.Reglamento
                    Case Is = 80
                        PGR1 += Concepto.Gravado
                    Case Is = 86
                        PGR2 += Concepto.Gravado
                    Case Is = 79
                        PGR3 += Concepto.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = PGR1
            mCONCEPTOS.Item("PGR2").Total = PGR2
            mCONCEPTOS.Item("PGR3").Total = PGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' 2%SN is zeroed first because the loop below accumulates with +=; without the reset,
            ' each repeated run (both processes call this step) would add onto the previous
            ' result.
            Try
                Dim mCONCEPTO As CLS_CONCEPTO
                mCONCEPTOS.Item("2%SN").Total = 0
                For Each mCONCEPTO In mCONCEPTOS
                    ' Only the key is trimmed, while the parameter list has every space removed,
                    ' so a list written as "01, 03" still matches the key "03". InStr returns 0
                    ' when the key is absent, which makes the whole condition false.
                    Dim Concep As String = mCONCEPTO.Clave.Trim & ","
                    ' The key is searched between commas, so only a whole key of Conceptos2pSn
                    ' matches ("5," is not found in ",51,"). Only perceptions ("P") with a
                    ' nonzero total and Totaliza set add to the tax.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & Concep) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And (mCONCEPTO.Totaliza) Then
                        ' Each qualifying perception adds its Total times the rate; with a rate of
                        ' 0.02, a Total of 1000 adds 20 to 2%SN.
                        mCONCEPTOS.Item("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    End If
                Next
            Catch ex As Exception
                MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
            End Try
        End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Copies the worker's incapacity, vacation and absence day counts into DINC, DVAC and
        ' DAUS. It then zeroes the net-pay concept: CHEQ for TARJETA or CHEQUE, and TOTA for every
        ' other pay type, including PREPAGO and EFECTIVO.
        Try
            mCONCEPTOS.Item("DINC").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
                    Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "   <<<<<---     MODULOS DE FUNCIONES        ---->>>>>  "


    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds one concept's taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 for
        ' Reglamento 80, 86 or 79; e.g. Total 1000 and Exento 300 under 80 add 700 to PGR1. Unlike
        ' c_PGR1_PERCEPCION_GRAVADA_, it accumulates, so applying it to a concept already summed
        ' by that step counts the amount twice.
        Try
            Select Case mCONCEPTO.Reglamento
                Case Is = 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    Protected Sub fnSALDOsDEDUCCIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Handles only concepts with IsManejaSaldo. A captured one takes Cap1 when positive and 0
        ' otherwise; Cap2 and Cap3 are not consulted here, unlike fnAplicaSaldoSyDeducciones. An
        ' uncaptured one is passed to CalculaSaldoConcepto with the negation of IsRestaSaldo as
        ' its flag.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.IsManejaSaldo Then
                    If mCONCEPTO.Capturado Then
                        ''Extrae las Cantidades Capturadas
                        If mCONCEPTO.Cap1 > 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        Call CalculaSaldoConcepto(mCONCEPTO, mSALDOS, Not mCONCEPTO.IsRestaSaldo)
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.fnSALDOsDEDUCCIONES : " & ex.Message)
        End Try
    End Sub

    '**************************************************************************************************
    '***************************************************************************************************

  
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal AplicaSaldos As Boolean, _
                                            ByVal Operacion As String)
        ' Handles every concept whose TipoConcepto is "D" after trimming and upper-casing. A
        ' captured deduction takes its first nonzero Cap1, Cap2 or Cap3, or 0 when all are zero.
        ' An uncaptured deduction is handed to fnCALCULaSALDoCONCEPTo with Operacion only when
        ' AplicaSaldos is true and the concept carries a balance; otherwise its Total stays as it
        ' was.
        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0

                        End If
                    Else
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Every deduction, captured or not, leaves this step with Exento and Gravado
                    ' at 0, so any later c_EXEN_EXENTOS_NOMINA_ or c_PGR1_PERCEPCION_GRAVADA_ pass
                    ' adds nothing from deductions.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub




#End Region
#Region "<<<< PROCESO DE CALCULO DE NOMINA LORVEZA       >>>>"


    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' The day-count steps run before any perception step, and all perception steps run before
        ' the summary totals, so each stage starts from the concepts the previous stage has just
        ' written.
        Try
            With Me
                .c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04_HONORARIOS_ASIMILABLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_05A_DIAS_PENDIENTES_B4_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20A_VAC_NO_DISF_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Prima vacacional and aguinaldo also receive the annual concept collection, and
                ' p_43 receives the balances and overtime as well, unlike the other perception
                ' steps.
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_23_TRASNVALE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_COMPENSACION_FIJA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29A_NOMINA_NO_COBRADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_43_DevolucionFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC, EXEN and the PGR1-PGR3 buckets are rebuilt here, after every perception
                ' step and before any deduction, from the Total, Exento and Gravado values the
                ' perception steps left.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ''Afecta Impuestos
                '***********************DEDUCCIONES
                Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' Just before this, fnAplicaSaldoSyDeducciones has settled the captured and
                ' balance-carrying deductions with AplicaSaldos True and Operacion "N". A
                ' Tabla_Ispt of "99" after Trim selects d_51_ISPT_, which also receives the annual
                ' concepts; any other value uses d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Else
                    .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' The ISPT adjustment and credit steps run after whichever ISPT variant was
                ' chosen. The annual adjustment is the only one of them that also receives the
                ' annuals, balances and overtime.
                .d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_CUOTA_SERVICROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                'DESCUENTOS

                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_DE_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61A_DIAS_PAGADOS_DE_MAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61B_AGUINALDOS_PAGADOS_DE_MAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Loan, savings-box, receivables and similar deductions receive mSALDOS so they
                ' can work from the worker's outstanding balances.
                .d_63_PRESTAMO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)


                .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65A_GAFFETES_BOTONES_TARJETAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_65B_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_65C_CXC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                .d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_68_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



                ''Partes Patronales
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The employer provisions run after every deduction and before the final totals.
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '****************************************
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '****************************************
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '****************************************
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '****************************************
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '****************************************

                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '****************************************
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '****************************************
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Before this, PERC is computed a second time, DEDU is summed and
                ' c_CHEQ_NOMINA_ELECTRONICA_ splits PERC minus DEDU into CHEQ or TOTA. 2%SN runs
                ' last and rebuilds itself from the final perception totals.
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub


#End Region
#Region "<<<< PROCESO DE CALCULO DE AGUINALDO LORVEZA     >>>>"
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Aguinaldo run: only the p_30 perception is computed, with no day-count steps and no
        ' fnAplicaSaldoSyDeducciones pass, so captured deductions keep whatever Total they already
        ' had.
        Try
            With Me
                Call .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The PGR buckets are refilled just before d_51x_REGLAMENTO_86_; Gravado under
                ' Reglamento 86 lands in PGR2.
                Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Call .d_68_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC is computed again after the pension deduction and before DEDU and the net
                ' split, in the same closing order as ProcesarCalculoNomina.
                Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 2%SN is reset and rebuilt here as well, so it reflects only the perception
                ' totals present after this run.
                Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVEZA.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
#End Region

#End Region

End Class
