' Payroll formulas that fill the totals of a concept collection keyed by concept code, one worker
' and period at a time. Each formula reads and writes the Total, Cap1 to Cap3, Exento and Gravado
' fields of the same collection, so later formulas see what earlier ones wrote. DEDU has to be
' summed before the net-pay formulas run, and EXEN before its deductible split. The protected subs
' restore captured amounts for perceptions and deductions and add taxable parts into the PGR
' buckets. Every routine catches its own exception and shows it in a message box instead of
' passing it on.
#Region "IMPORTS"
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.CORE
#End Region

''' <summary>
''' FORMULAS UTILIZADA PATA LA NOMINA EN CRYSTAL
''' </summary>
''' <remarks></remarks>
Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO
#Region " SUPER CLASE" 'CLS_CRYSTAL_SFO_028
#Region "EJECUCION DE PROCESOS"

#Region "REGRESOS DE NOMINA"
#End Region

#Region "NOMINA"

#Region "DEDUCCIONES Y CONTABILIDAD"
    ''' <summary>
    ''' Adds into DEDU the Total of every concept whose trimmed type is "D" and whose Totaliza flag
    ''' is set. For example, deductions of 100 and 150 with Totaliza give a DEDU of 250, and a third
    ''' deduction without Totaliza adds nothing.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try


            'ESTE OK 30
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works out net pay as PERC less DEDU and writes it to exactly one payment concept chosen by
    ''' the trimmed, upper-cased TipoPago. TARJETA goes to TARJ, CHEQUE to CHEQ and EFECTIVO to
    ''' TOTA. For example, PERC 1000 and DEDU 250 give 750 in TARJ for a card worker. Any other
    ''' payment type leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is read before the outputs are reset, so DEDU must already hold its
                ' final sum.
                Dim mTOTAPAGAR As Double = (.Item("PERC").Total - .Item("DEDU").Total)
                'OK 35
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTOTAPAGAR
                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                    .Item("CHEQ").Total = mTOTAPAGAR
                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                    .Item("TOTA").Total = mTOTAPAGAR
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same routing of net pay as the formula above, with one addition: when DEDU is not zero it
    ''' first calls CreaSobreGiro with the worker key, the period's current sequence, the net and
    ''' the period key.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CREAR SOBREGIROS CON SALDOS A FAVOR DEL TRABJADOR
            With mCONCEPTOS
                Dim mSOBREGIRO As Integer
                Dim mTOTAPAGAR As Double = (.Item("PERC").Total - .Item("DEDU").Total)

                If .Item("DEDU").Total <> 0 Then
                    mSOBREGIRO = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mTOTAPAGAR, mPERIODO.Clave.Trim)
                    ' A negative net puts its absolute value in SGIRO. For example, PERC 500 and
                    ' DEDU 700 give -200, so SGIRO becomes 200 while the payment concept below
                    ' still receives -200. A positive net sets SGIRO to zero. When DEDU is zero,
                    ' SGIRO is not touched at all.
                    If mTOTAPAGAR < 0 Then
                        Dim mTOTAL As Double = (mTOTAPAGAR * (-1))
                        .Item("SGIRO").Total = mTOTAL
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                'OK 35
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTOTAPAGAR
                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                    .Item("CHEQ").Total = mTOTAPAGAR
                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                    .Item("TOTA").Total = mTOTAPAGAR
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only for TARJETA or CHEQUE workers, CHEQ1 gets PERC minus the sum of concepts 51, 59, 65 and
    ''' REDO. For other payment types CHEQ1 keeps whatever value it had, because there is no reset.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'este ok 56
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = (.Item("PERC").Total - (mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("59").Total + mCONCEPTOS.Item("65").Total + mCONCEPTOS.Item("REDO").Total))
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only for EFECTIVO workers, TOTA gets PERC minus DEDU. Other payment types leave TOTA
    ''' unchanged.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'este ok 36
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function


    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTE OK 37
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mEXEN_2010 As Double = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so the test reads as a non-zero "P" concept, or
                ' concept 49 whatever its type or total.
                If (mCONCEPTO.TipoConcepto.Trim = "P") And (Not (mCONCEPTO.Total = 0)) Or ((mCONCEPTO.Clave.Trim = "49")) Then
                    mEXEN_2010 += (mCONCEPTO.Exento)
                End If
            Next
            ' EXEN is replaced by the new sum rather than added to.
            mCONCEPTOS("EXEN").Total = mEXEN_2010
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits EXEN by FactorSubcidio taken as a percent, so it must run after the EXEN formula. For
    ''' example, EXEN 1000 with factor 30 gives EXDED 300 and EXNDE 700. With a factor of zero,
    ''' neither EXDED nor EXNDE is written.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'OK 37
            With mCONCEPTOS
                If Not (gPARAMS02.FactorSubcidio = 0) Then
                    Dim mFactor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mEXDED As Double = .Item("EXEN").Total * mFactor
                    Dim mEXNDE As Double = .Item("EXEN").Total - mEXDED
                    .Item("EXDED").Total = mEXDED
                    .Item("EXNDE").Total = mEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Passes the work to GENERA_PERCEPCION_GRAVADA_ with the same arguments. Any exception from it
    ''' is shown here.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'OK 38
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCLAVETMP As String
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            'OK
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' The key gets a trailing comma and is searched for anywhere in Conceptos2pSn.
                ' Only non-zero "P" concepts with Totaliza set count toward 2%SN and B2%N.
                mCLAVETMP = mCONCEPTO.Clave.Trim & ","

                'FUNCIONES IETU
                If InStr(gPARAMS02.Conceptos2pSn, mCLAVETMP) _
                    And (mCONCEPTO.TipoConcepto.Trim = "P") _
                    And (Not (mCONCEPTO.Total = 0)) _
                    And (mCONCEPTO.Totaliza) Then
                    ' The rate is multiplied directly, with no division by 100. A rate of 0.02 on
                    ' a total of 1000 adds 20 to 2%SN and 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += (mCONCEPTO.Total)
                End If

                ' The list and the key are wrapped in commas, so only a whole key in the list
                ' adds to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += (mCONCEPTO.Total)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS. It then zeros
    ''' CHEQ for TARJETA or CHEQUE workers and TOTA for everyone else.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'OK
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            'PASAR A EFECTIVO
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works out the foreign-currency concepts. 01A comes from Cap1 converted by TipoCambio, or
    ''' from Cap3 as it stands, and half of it is the base for 61. Concept 61 in turn feeds 50.
    ''' Nothing happens unless 01A has at least one non-zero capture.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mPERIODO1 As CLS_PERIODO
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Try
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCONCEPTOS1 = mCONCEPTOS

            Dim mDIAS As Integer
            Dim mDIAS_PAGAR As Integer
            Dim mMONTO50 As Double
            mDIAS = DateTime.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))
            mMONTO50 = mCONCEPTOS1.Item("50").Total

            Dim mDIVISA_POR As Double = 0, mMONTO_CHEQ1 As Double
            ' If only Cap2 of 01A is set, this block is entered but 01A and its half stay at zero.
            ' Concept 61 then falls back to minus 65A.
            If (mCONCEPTOS1.Item("01A").Cap1 <> 0) Or (mCONCEPTOS1.Item("01A").Cap2 <> 0) Or (mCONCEPTOS1.Item("01A").Cap3 <> 0) Then
                If (mCONCEPTOS1.Item("01A").Cap1 <> 0) Then
                    ' For example, Cap1 100 at an exchange rate of 20 gives 01A 2000 and a half of
                    ' 1000.
                    mCONCEPTOS1.Item("01A").Total = mCONCEPTOS1.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    mDIVISA_POR = mCONCEPTOS1.Item("01A").Total / 2
                ElseIf (mCONCEPTOS1.Item("01A").Cap3 <> 0) Then
                    mCONCEPTOS1.Item("01A").Total = mCONCEPTOS1.Item("01A").Cap3
                    mDIVISA_POR = mCONCEPTOS1.Item("01A").Total / 2
                End If

                ' A captured value for 61 wins in the order Cap1, Cap2, Cap3.
                If (mCONCEPTOS1.Item("61").Cap1 <> 0) Then
                    mCONCEPTOS1.Item("61").Total = mCONCEPTOS1.Item("61").Cap1
                ElseIf (mCONCEPTOS1.Item("61").Cap2 <> 0) Then
                    mCONCEPTOS1.Item("61").Total = mCONCEPTOS1.Item("61").Cap2
                ElseIf (mCONCEPTOS1.Item("61").Cap3 <> 0) Then
                    mCONCEPTOS1.Item("61").Total = mCONCEPTOS1.Item("61").Cap3
                Else
                    ' The fallback is half of 01A less 65A, for example 1000 less 200 gives 800.
                    ' Storing it in Cap1 and marking it captured means a later run takes the Cap1
                    ' branch with this same value.
                    mCONCEPTOS1.Item("61").Total = (mDIVISA_POR - mCONCEPTOS1.Item("65A").Total)
                    mCONCEPTOS1.Item("61").Cap1 = mCONCEPTOS1.Item("61").Total
                    mCONCEPTOS1.Item("61").Capturado = True
                    mCONCEPTOS1.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If (mCONCEPTOS1.Item("50").Cap1 <> 0) Then
                    ' Cap1 keeps the amount captured and is marked captured. Each run subtracts
                    ' CHEQ from that amount, not from a previous result.
                    mCONCEPTOS1.Item("50").Total = mCONCEPTOS1.Item("50").Cap1 - mCONCEPTOS1.Item("CHEQ").Total
                    mCONCEPTOS1.Item("50").Capturado = True
                    mCONCEPTOS1.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf (mCONCEPTOS1.Item("50").Cap2 <> 0) Then
                    mCONCEPTOS1.Item("50").Total = mCONCEPTOS1.Item("50").Cap2
                ElseIf (mCONCEPTOS1.Item("50").Cap3 <> 0) Then
                    mCONCEPTOS1.Item("50").Total = mCONCEPTOS1.Item("50").Cap3
                Else
                    ' Uses the 61 total set just above, so 61 must be resolved before 50. For
                    ' example, 61 at 800 less CHEQ at 300 gives 500, while Cap1 keeps 800.
                    mCONCEPTOS1.Item("50").Cap1 = mCONCEPTOS1.Item("61").Total
                    mCONCEPTOS1.Item("50").Total = mCONCEPTOS1.Item("50").Cap1 - mCONCEPTOS1.Item("CHEQ").Total
                    mCONCEPTOS1.Item("50").Capturado = True
                    mCONCEPTOS1.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function


    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "APLICACION DE SALDOS Y SUBSIDIO"
    ''' <summary>
    ''' For every "P" concept whose Total is zero, a captured one gets back its first non-zero
    ''' capture, checked in the order Cap1, Cap2, Cap3. The concept's exempt part is then cleared,
    ''' and all of it is taxable only when ClaseCon is "NORMAL". Perceptions with a non-zero total
    ''' are left as they are.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal Operacion As String
                                      )
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                'MODIFICACION PARA SUBSIDIAR PERCEPCIONES "V" SIN IMPORTAR TOTALES (POR SI MODIFICAN EN AUTOMATICA)
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "P") And (mCONCEPTO.Total = 0) Then
                    If (mCONCEPTO.Capturado) Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    ' IIf returns Object, so the chosen value is converted back when it is
                    ' assigned to Gravado.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part, Total less Exento, of one concept into a PGR bucket chosen by its
    ''' Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3. For example, a total of 500 with 120
    ''' exempt adds 380. Other codes add nothing. The buckets are only added to, so the caller must
    ''' reset them.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                  )
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    ' Clave para el IMSS PATRON
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)


                Case 86
                    ' Clave para el INFONAVIT TRABAJADOR
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    'clave para fonacot
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Processes each "D" concept. A captured one takes its first non-zero capture. One that is not
    ''' captured has its balance worked out by fnCALCULaSALDoCONCEPTo, but only when AplicaSaldos is
    ''' true and the concept manages a balance. Otherwise it keeps its current total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal AplicaSaldos As Boolean,
                                      ByVal Operacion As String
                                      )
        'CALCULAR Y AJUSTAR SALDOS #33
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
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
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If

                        End If
                    End If

                    ' Exento and Gravado are set to zero for every deduction, whichever branch was
                    ' taken.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

#End Region

#Region "RUTINAS EXTRAS"

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls on or before today.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mMES As Integer = Month(FechaIngreso)
        Dim mDIA As Integer = DateAndTime.Day(FechaIngreso)
        Dim mFechastr As String
        Dim mFecha As Date
        Dim mDias As Integer
        ' A 29 February hire date becomes 28 February in a year that is not a leap year, so the
        ' date string can still be parsed.
        If (mMES = 2 And mDIA = 29) And (DateTime.IsLeapYear(Date.Now.Year) = False) Then
            mFechastr = CInt(mDIA - 1).ToString + "/" + mMES.ToString + "/" + Date.Now.Year.ToString
        Else
            mFechastr = mDIA.ToString + "/" + mMES.ToString + "/" + Date.Now.Year.ToString
        End If

        ' The text is built day/month/year and is read with that exact pattern, so the
        ' current culture does not change the date.
        mFecha = DateTime.ParseExact(mFechastr, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' Counts the days from this year's anniversary to today. Zero or more keeps this
        ' year's date. Otherwise the same day one year earlier is used. For a hire on 15/3, a run
        ' on 10/6 gives 15/3 this year, and a run on 1/2 gives 15/3 last year.
        mDias = DateDiff(DateInterval.Day, mFecha, Date.Today)
        If mDias >= 0 Then
            Return mFecha
        Else
            ' The same leap-year adjustment is applied again, this time for the previous year.
            If (mMES = 2 And mDIA = 29) And (DateTime.IsLeapYear(Date.Now.Year - 1) = False) Then
                mFechastr = CInt(mDIA - 1).ToString + "/" + mMES.ToString + "/" + CInt(Date.Now.Year - 1).ToString
            Else
                mFechastr = mDIA.ToString + "/" + mMES.ToString + "/" + CInt(Date.Now.Year - 1).ToString
            End If
            Return DateTime.ParseExact(mFechastr, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

#End Region

#End Region
#End Region
End Class
