' Payroll formula routines that each read and write entries of one worker's concept collection,
' looked up by text key, and share global settings in gPARAMS02. The functions declare no return
' type and return nothing, and every result is written back into the collection. Formulas
' therefore depend on each other through the order they run in: c_EXEN_DEDUCIBLE_ reads the EXEN
' total that c_EXEN_EXENTOS_NOMINA_ writes, and c_TOTA_NOMINA_EN_EFECTIVO_ reads PERC and DEDU.
' Each routine catches any exception, shows it in a message box prefixed by its own name and
' carries on, so totals written before the failure stay in place. The protected fnAplica routines
' copy captured values into totals by concept type, fnREGLAMENTO_IMPUESTOS sorts taxable amounts
' into PGR1 to PGR3, and fnUltimoAniversario works out the most recent anniversary of a hire date.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU only when the payment type, trimmed and compared without regard
    ''' to case, is EFECTIVO; for any other type TOTA keeps whatever value it had. Example: PERC
    ''' 5000 and DEDU 1200 give TOTA 3800, and deductions above perceptions give a negative total.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' SI EL PAGO DEL TRABAJADOR ES EN EFECTIVO
        ' CALCULA EL TOTAL NETO QUE HABRA DE PAGARSE EN EFECTIVO A TRAVES DE LA NOMINA
        ' ES DERIVADO PORQUE SE CALCULA IGUAL AL RENGLON 39 DEL FORMATO 1311
        ' EL MISMO RECIBE EL NOMBRE DE COSTO TOTAL DE LA MANO DE OBRA

        Try

            Dim mCOLEC As CLS_COLLECTION_CONCEPTOS

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                mCOLEC = mCONCEPTOS

                With mCOLEC

                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                End With

            End If

        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds EXEN from scratch on each call by summing Exento amounts, so its previous value
    ''' never carries over.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTo As CLS_CONCEPTO
            Dim TotalEXENTOS As Double = 0
            For Each mCONCEPTo In mCONCEPTOS
                ' And binds tighter than Or, so a perception counts only when its Total is
                ' nonzero, while the concept keyed 49 counts whatever its type or Total. Example:
                ' perceptions with Exento 300 and 0, a zero-total perception with Exento 50 and
                ' concept 49 with Exento 20 give EXEN 320.
                If (mCONCEPTo.TipoConcepto.Trim = "P" And mCONCEPTo.Total <> 0) Or mCONCEPTo.Clave.Trim = "49" Then
                    TotalEXENTOS += mCONCEPTo.Exento
                End If
            Next

            mCONCEPTOS.Item("EXEN").Total = TotalEXENTOS

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits EXEN into deductible and non-deductible parts with FactorSubcidio read as a
    ''' percentage, so it must run after c_EXEN_EXENTOS_NOMINA_ has filled EXEN.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLEC As CLS_COLLECTION_CONCEPTOS
            mCOLEC = mCONCEPTOS

            Dim FactorSubcidio As Double
            Dim Deducible As Double
            Dim NODeducible As Double


            ' With a zero factor nothing is written, and EXDED and EXNDE keep their earlier values
            ' rather than being cleared.
            If gPARAMS02.FactorSubcidio <> 0 Then

                FactorSubcidio = gPARAMS02.FactorSubcidio / 100
                ' Example: FactorSubcidio 30 gives a factor of 0.3; with EXEN 1000, EXDED becomes
                ' 300 and EXNDE 700, so the two parts always add back up to EXEN.
                Deducible = mCOLEC.Item("EXEN").Total * FactorSubcidio
                NODeducible = mCOLEC.Item("EXEN").Total - Deducible

                mCOLEC.Item("EXDED").Total = Deducible
                mCOLEC.Item("EXNDE").Total = NODeducible

            End If

        Catch ex As Exception

            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)

        End Try

    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' All the work happens in GENERA_PERCEPCION_GRAVADA_; an exception it throws is reported
        ' under this formula's name.
        Try
            'Esta Formula afecta a Otras
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills three totals in one pass over the concepts: 2%SN and B2%N from the concepts listed in
    ''' Conceptos2pSn, and BIETU from those listed in ConceptosIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTo As CLS_CONCEPTO
            Dim ConceptoANALIZAR As String
            ' The totals are accumulated with += below, so they are zeroed first; without this a
            ' second run would add onto the previous result.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0


            For Each mCONCEPTo In mCONCEPTOS
                ' Only a whole key listed in Conceptos2pSn matches.
                ConceptoANALIZAR = mCONCEPTo.Clave.Trim & ","
                ' Spaces are removed from the list, which is wrapped in commas, and the key is
                ' searched with a comma on each side. Example: list "01, 05" becomes ",01,05,";
                ' key 05 matches, keys 5 and 0 do not. The InStr position meets the Boolean tests
                ' through a bitwise And, where True is -1, so a found position stays nonzero.
                ' Besides being listed, the concept must be a perception with a nonzero Total and
                ' Totaliza set.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & ConceptoANALIZAR) And _
                (mCONCEPTo.TipoConcepto.Trim = "P") And _
                (mCONCEPTo.Total <> 0) And _
                (mCONCEPTo.Totaliza) Then
                    ' The rate is used as a plain multiplier, unlike FactorSubcidio, which is
                    ' divided by 100; B2%N gathers the same totals without the rate, so 2%SN
                    ' equals B2%N times the rate.
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTo.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTo.Total
                End If
                ' This test has no type, Totaliza or nonzero check, so deductions or any other
                ' concept listed in ConceptosIETU add their Total to BIETU too.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTo.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTo.Total
                End If
            Next

        Catch ex As Exception

            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Copies incapacity and absence days from the worker into DINCAP and DAUS, then zeroes one
    ''' payout total: CHEQ for card or cheque payment, TOTA for every other payment type, EFECTIVO
    ''' included.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad ' Se calcula porque se afecto un valor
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

    ''' <summary>
    ''' Runs its work only when at least one of the three captured values of 01A is nonzero,
    ''' deriving 01A, then 61 from 01A, then 50 from 61.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim TotalNomina As Double = mConc("50").Total

            Dim TotalMes As Double
            If mConc("01A").Cap1 <> 0 Or mConc("01A").Cap2 <> 0 Or mConc("01A").Cap3 <> 0 Then

                ' Cap1 is converted with gPARAMS02.TipoCambio while Cap3 is taken as is, and
                ' TotalMes is half the result. Example: Cap1 100 with TipoCambio 20 gives 01A 2000
                ' and TotalMes 1000. When only Cap2 is set neither branch runs, so 01A keeps its
                ' Total and TotalMes stays 0.
                If mConc("01A").Cap1 <> 0 Then
                    mConc("01A").Total = mConc("01A").Cap1 * gPARAMS02.TipoCambio
                    TotalMes = mConc("01A").Total / 2
                ElseIf mConc("01A").Cap3 <> 0 Then
                    mConc("01A").Total = mConc("01A").Cap3
                    TotalMes = mConc("01A").Total / 2
                End If

                '------------------------ ----------------------------------------------------------------
                ' ACUMULADO DESTINOS 01 ACTUALIZACION
                '------------------------ ----------------------------------------------------------------
                If mConc("61").Cap1 <> 0 Then
                    ' A captured value of 61 wins, checked in the order Cap1, Cap2, Cap3.
                    mConc("61").Total = mConc("61").Cap1
                ElseIf mConc("61").Cap2 <> 0 Then
                    mConc("61").Total = mConc("61").Cap2
                ElseIf mConc("61").Cap3 <> 0 Then
                    mConc("61").Total = mConc("61").Cap3
                Else
                    ' Otherwise 61 is TotalMes minus the total of 65A, stored back into Cap1,
                    ' marked captured and recorded as an incidence for the worker, so if the same
                    ' collection is calculated again the Cap1 branch returns this stored amount.
                    ' Example: TotalMes 1000 and 65A 150 give 850.
                    mConc("61").Total = TotalMes - mConc("65A").Total
                    mConc("61").Cap1 = mConc("61").Total
                    mConc("61").Capturado = True
                    mConc("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If
                '------------------------ ----------------------------------------------------------------


                If mConc("50").Cap1 <> 0 Then
                    ' Only this branch and the derived one subtract CHEQ; Cap2 and Cap3 are taken
                    ' as they are.
                    mConc("50").Total = mConc("50").Cap1 - mConc("CHEQ").Total
                    mConc("50").Capturado = True
                    mConc("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf mConc("50").Cap2 <> 0 Then
                    mConc("50").Total = mConc("50").Cap2
                ElseIf mConc("50").Cap3 <> 0 Then
                    mConc("50").Total = mConc("50").Cap3
                Else
                    ' Example: 61 at 850 and CHEQ 200 store Cap1 850 and give 50 a Total of 650; a
                    ' later run takes the Cap1 branch and gives the same result while CHEQ is
                    ' unchanged.
                    mConc("50").Cap1 = mConc("61").Total
                    mConc("50").Total = mConc("50").Cap1 - mConc("CHEQ").Total
                    mConc("50").Capturado = True
                    mConc("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONC As CLS_CONCEPTO

            For Each mCONC In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONC.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes no period, unlike the other formulas. Uses only the REMANENTE column of the first row
    ''' returned for the worker's company and key; with no table or no rows SOBRE is left untouched.
    ''' </summary>
    Public Function c_SOBRESUELDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dt As DataTable = CLS_CALCULO.AfectaRemanenteExtras(mTRAB.ClaveCompania.Trim, mTRAB.Clave.Trim, 0, "T")
            Dim TotalRemanente As Double = 0
            Dim DiasVigentes As Double = 0
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    ' A null REMANENTE counts as 0, in which case SOBRE is still written, as 0.
                    If Not IsDBNull(dt.Rows(0)("REMANENTE")) Then
                        TotalRemanente = dt.Rows(0)("REMANENTE")
                    End If
                    DiasVigentes = mConc("DVIG").Total + mConc("SEPD").Total
                    DiasVigentes = DiasVigentes - mConc("DAUS").Total
                    ' The remanente is divided by 7 and multiplied by DVIG plus SEPD minus DAUS.
                    ' Example: REMANENTE 700 with DVIG 6, SEPD 1 and DAUS 2 gives 100 times 5, so
                    ' SOBRE is 500 in both Cap1 and Total.
                    mConc("SOBRE").Cap1 = (TotalRemanente / 7) * DiasVigentes
                    mConc("SOBRE").Total = mConc("SOBRE").Cap1
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_SOBRESUELDO() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills in only perceptions whose Total is still zero, so totals set by earlier formulas are
    ''' kept.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
  ByVal Operacion As String)
        Try
            Dim mCONCEPTo As CLS_CONCEPTO
            'Recorremos los conceptos de la nomina primero la percepcion
            For Each mCONCEPTo In mCONCEPTOS
                ' The type test trims and ignores case; a perception not marked Capturado stays at
                ' 0 but still has Exento and Gravado reset.
                If mCONCEPTo.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTo.Total = 0 Then
                    If mCONCEPTo.Capturado Then
                        ' The first nonzero of Cap1, Cap2, Cap3 wins. Example: Cap1 0, Cap2 40 and
                        ' Cap3 90 give 40.
                        If mCONCEPTo.Cap1 <> 0 Then
                            mCONCEPTo.Total = mCONCEPTo.Cap1
                        ElseIf mCONCEPTo.Cap2 <> 0 Then
                            mCONCEPTo.Total = mCONCEPTo.Cap2
                        ElseIf mCONCEPTo.Cap3 <> 0 Then
                            mCONCEPTo.Total = mCONCEPTo.Cap3
                        Else
                            mCONCEPTo.Total = 0
                        End If
                    End If
                    mCONCEPTo.Exento = 0
                    ' The ClaseCon comparison is exact, with no trimming or case folding; any
                    ' other class leaves Gravado at 0 even though Exento is 0 as well.
                    mCONCEPTo.Gravado = IIf(mCONCEPTo.ClaseCon = "NORMAL", mCONCEPTo.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Works like fnAplicaPercepciones for type C concepts, except that only captured concepts with
    ''' a zero Total are touched and both Exento and Gravado always end at 0.
    ''' </summary>
    Protected Sub fnAplicaConceptos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                        ByVal Operacion As String)
        Try
            Dim mCONCEPTo As CLS_CONCEPTO
            'Recorremos los conceptos de la nomina Conceptos
            For Each mCONCEPTo In mCONCEPTOS
                If mCONCEPTo.TipoConcepto.Trim.ToUpper = "C" And mCONCEPTo.Total = 0 And mCONCEPTo.Capturado Then
                    If mCONCEPTo.Capturado Then
                        If mCONCEPTo.Cap1 <> 0 Then
                            mCONCEPTo.Total = mCONCEPTo.Cap1
                        ElseIf mCONCEPTo.Cap2 <> 0 Then
                            mCONCEPTo.Total = mCONCEPTo.Cap2
                        ElseIf mCONCEPTo.Cap3 <> 0 Then
                            mCONCEPTo.Total = mCONCEPTo.Cap3
                        Else
                            mCONCEPTo.Total = 0
                        End If
                    End If
                    mCONCEPTo.Exento = 0
                    mCONCEPTo.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaConceptos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a concept's taxable part, Total minus Exento, to one accumulator chosen by its
    ''' Reglamento value: 80 to PGR1, 86 to PGR2, 79 to PGR3, while any other value adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    ' Accumulation uses +=, so calling this twice for the same concept counts it
                    ' twice. Example: Total 1000 and Exento 300 add 700.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select

        Catch ex As Exception

            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other two fnAplica routines, this handles every deduction whatever its current
    ''' Total, so a captured deduction is always overwritten from its captured values, or set to
    ''' zero if all three are zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal AplicaSaldos As Boolean, _
                                     ByVal Operacion As String)
        Try
            Dim mCONCEPTo As CLS_CONCEPTO
            'Recorremos los conceptos de la nomina Conceptos SALDOS y Deducciones
            For Each mCONCEPTo In mCONCEPTOS
                If mCONCEPTo.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTo.Capturado Then
                        If mCONCEPTo.Cap1 <> 0 Then
                            mCONCEPTo.Total = mCONCEPTo.Cap1
                        ElseIf mCONCEPTo.Cap2 <> 0 Then
                            mCONCEPTo.Total = mCONCEPTo.Cap2
                        ElseIf mCONCEPTo.Cap3 <> 0 Then
                            mCONCEPTo.Total = mCONCEPTo.Cap3
                        Else
                            mCONCEPTo.Total = 0
                        End If
                    Else
                        'SI ES UN SALDO, DEBE DE APLICARSE YA QUE NO EXISTE MOVIMIENTOS DE SALDOS MANUALES.
                        If AplicaSaldos Then
                            ' An uncaptured deduction is worked out by fnCALCULaSALDoCONCEPTo from
                            ' the balances only when AplicaSaldos is set and the concept keeps a
                            ' balance; otherwise its Total is left as it was.
                            If mCONCEPTo.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTo, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts.
                    mCONCEPTo.Exento = 0
                    mCONCEPTo.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest date on or before today with the hire date's day and month; the year of
    ''' FechaIngreso plays no part, and the result has no time of day.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        Dim ultAniv As String
        ' February 29 falls back to February 28 in a non-leap year.
        If mes = 2 And dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                ultAniv = (dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString
            Else
                ultAniv = dia & "/" & mes & "/" & Date.Now.Year.ToString
            End If
        Else
            ultAniv = dia & "/" & mes & "/" & Date.Now.Year.ToString
        End If

        Dim FechaUltimoAniv As Date
        Dim Diferencia As Integer
        ' The text is built as day/month/year to match the d/M/yyyy pattern under the invariant
        ' culture, so parsing does not depend on the machine's date settings.
        FechaUltimoAniv = DateTime.ParseExact(ultAniv, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' The built anniversary is at midnight, so an anniversary falling today gives a difference
        ' of at least 0 and today's date is returned.
        Diferencia = DateDiff(DateInterval.Day, FechaUltimoAniv, Date.Now)

        'Si la Diferencia es positiva o cero Ultimo FechaUltimoAniv = FechaUltimoAniv
        'Si la Diferencia es NEGATIVA ,  Retornamos Un Año Menos

        If Diferencia >= 0 Then
            Return FechaUltimoAniv
        Else
            ' When this year's anniversary is still ahead, the same rule is applied to the
            ' previous year, whose own leap status decides February 29. Example: a hire day of
            ' March 15 with today in January returns March 15 of last year.
            If mes = 2 And dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    ultAniv = (dia - 1) & "/" & mes & "/" & CStr(Date.Now.Year - 1)
                Else
                    ultAniv = dia & "/" & mes & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                ultAniv = dia & "/" & mes & "/" & CStr(Date.Now.Year - 1)
            End If
            Return DateTime.ParseExact(ultAniv, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
