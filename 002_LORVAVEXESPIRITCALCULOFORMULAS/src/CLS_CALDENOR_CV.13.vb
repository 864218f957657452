Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CONSTANTES.MOD_CONSTANTES_ESPIRIT
Imports LORVAVEX.ESPIRIT.VARIABLES_GLOBALES
Imports LORVAVEX.ESPIRIT.CONTROLES.MOD_CONTROLESIND
Imports LORVAVEX.ESPIRIT.MOD_UTILIDADES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Suma las deducciones
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        ' Any exception, including a missing key in the collection, only shows a message box and
        ' returns. Totals already written stay as they are, so DEDU can be left partly summed.
        Try
            ' DEDU is reset first because it accumulates with +=. Run this after every deduction
            ' total is final and before the net pay functions that read DEDU.
            mCONCEPTOS("DEDU").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' Only deductions flagged Totaliza count, so a deduction kept for information does
                ' not lower net pay.
                If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += oCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Crea una Percepciones de cheque
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTotal As Double
        Dim g_conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            g_conceptos = mCONCEPTOS
            ' Net pay is PERC minus DEDU. It can be negative, and that negative value is stored as
            ' is.
            dTotal = (g_conceptos("PERC").Total - g_conceptos("DEDU").Total)
            ' All three payment concepts are cleared first, so only the one matching the pay type
            ' holds the net. An unrecognised or empty pay type leaves all three at zero.
            g_conceptos("CHEQ").Total = 0
            g_conceptos("TOTA").Total = 0
            g_conceptos("TARJ").Total = 0

            ' The pay type is trimmed and upper-cased, so "cheque " and "CHEQUE" match alike.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                g_conceptos("TARJ").Total = dTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                g_conceptos("CHEQ").Total = dTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                g_conceptos("TOTA").Total = dTotal
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Crea una Percepciones de cheque 
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTotal As Double
        Dim g_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim g_Trabajador As CLS_TRABAJADORc
        Dim g_Periodo As CLS_PERIODO
        Dim iRES As Integer
        Try

            g_conceptos = mCONCEPTOS
            g_Trabajador = mTRABAJADOR
            g_Periodo = mPERIODO

            dTotal = (g_conceptos("PERC").Total - g_conceptos("DEDU").Total)

            ' The overdraft step runs only when there are deductions. With DEDU at zero, SGIRO
            ' keeps whatever value it already had.
            If g_conceptos("DEDU").Total <> 0 Then
                ' CreaSobreGiro receives the signed net, whether positive or negative.
                iRES = CLS_CONCEPTO.CreaSobreGiro(g_Trabajador.Clave.Trim, g_Periodo.SecuenciaActual, dTotal, g_Periodo.Clave.Trim)
                ' SGIRO holds the shortfall as a positive amount. For example, PERC 1000 and DEDU
                ' 1200 give a net of -200, so SGIRO is 200 while the payment concept gets -200.
                If dTotal < 0 Then
                    Dim dVAL As Double = dTotal * -1
                    g_conceptos("SGIRO").Total = dVAL
                Else
                    g_conceptos("SGIRO").Total = 0
                End If
            End If

            g_conceptos("CHEQ").Total = 0
            g_conceptos("TOTA").Total = 0
            g_conceptos("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                g_conceptos("TARJ").Total = dTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                g_conceptos("CHEQ").Total = dTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                g_conceptos("TOTA").Total = dTotal
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Crea una percepcion de cheque con moneda extrnjera
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' This applies to card and cheque pay only. For cash, CHEQ1 is left untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' CHEQ1 subtracts only concepts 51, 59, 65 and REDO from PERC, not the whole
                    ' DEDU total.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suma total de la nomina 
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    ' For any pay type other than cash, TOTA is not written here.
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula la percepcion exenta
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim dTotal As Double
        Try

            dTotal = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' In Visual Basic, And binds tighter than Or, so this reads as (a non-zero
                ' perception) or (key 49). Concept 49 is summed whatever its type or total.
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Total <> 0 _
                    Or oCONCEPTO.Clave.Trim = "49" Then
                    dTotal = dTotal + oCONCEPTO.Exento
                End If
            Next
            ' Run this before c_EXEN_DEDUCIBLE_, which splits the EXEN total.
            mCONCEPTOS("EXEN").Total = dTotal
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula la percepcion exenta deducible que no entra en la declaracion anual
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dEXENDED As Double
        Dim dEXNODED As Double
        Dim dFactor As Double
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage. With 40, an EXEN of 1000 gives EXDED 400 and
                ' EXNDE 600. When the factor is zero, both concepts keep their previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    dFactor = gPARAMS02.FactorSubcidio / 100
                    dEXENDED = .Item("EXEN").Total * dFactor
                    dEXNODED = .Item("EXEN").Total - dEXENDED
                    .Item("EXDED").Total = dEXENDED
                    .Item("EXNDE").Total = dEXNODED
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula la percepcion gravada relativa al sueldo normal ISR
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula el dos por ciento sobre la nomina
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim iPaso As String

        Try
            ' The three accumulators are reset because the loop adds to them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each oCONCEPTO In mCONCEPTOS

                ' The key is searched as ",key," in the list wrapped in commas, so only a whole
                ' key matches, first and last included. This stops "5" from matching inside "50".
                iPaso = oCONCEPTO.Clave.Trim & ","

                ' InStr returns a position, and any non-zero position counts as a match.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & iPaso, CompareMethod.Binary) And _
                oCONCEPTO.TipoConcepto.Trim = "P" And Not oCONCEPTO.Total = 0 And _
                oCONCEPTO.Totaliza = True Then
                    ' The rate multiplies the total directly. With a rate of 0.02, a total of 5000
                    ' adds 100 to 2%SN and 5000 to the base B2%N.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + (oCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total = mCONCEPTOS("B2%N").Total + (oCONCEPTO.Total)
                End If

                ' The IETU base takes every concept whose whole key appears in ConceptosIETU. It
                ' has no type, Totaliza or non-zero filter.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & iPaso, CompareMethod.Binary) Then
                    mCONCEPTOS("BIETU").Total = mCONCEPTOS("BIETU").Total + oCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' No realiza el calculo si el trabajador esta incapacitado
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque pay both clear CHEQ. Any other pay type, including an empty one,
            ' clears TOTA.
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
    ''' Se aplicada al concepto 01A Dolares de America , consiste en una equivalencia en pesos mas un 50 por ciento
    ''' </summary>
    ''' <param name="mTRABAJADOR">Mandar un objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto de tipo periodo</param>
    ''' <param name="mCONCEPTOS">Objeto de tipo Conceptos de nomina similar al del periodo</param>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim iTotal As Double
        Dim iDiasMes As Integer
        Dim Bco As Double
        Try

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            iDiasMes = DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))

            Bco = oCONCEPTOS.Item("50").Total  'BANCO

            ' The block runs when any capture of 01A is non-zero. With only Cap2 set, the 01A
            ' total is not recalculated and the half used below stays 0.
            If oCONCEPTOS.Item("01A").Cap1 <> 0 Or oCONCEPTOS.Item("01A").Cap2 <> 0 Or oCONCEPTOS.Item("01A").Cap3 <> 0 Then

                If oCONCEPTOS.Item("01A").Cap1 <> 0 Then
                    ' Cap1 is the foreign amount converted at TipoCambio. For example, 100 at a
                    ' rate of 20 gives 2000, and half of that is 1000.
                    oCONCEPTOS.Item("01A").Total = oCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    iTotal = oCONCEPTOS.Item("01A").Total / 2
                Else
                    If oCONCEPTOS.Item("01A").Cap3 <> 0 Then
                        ' Cap3 is taken as an amount already in local currency.
                        oCONCEPTOS.Item("01A").Total = oCONCEPTOS.Item("01A").Cap3
                        iTotal = oCONCEPTOS.Item("01A").Total / 2
                    End If
                End If

                If oCONCEPTOS.Item("61").Cap1 <> 0 Then
                    oCONCEPTOS.Item("61").Total = oCONCEPTOS.Item("61").Cap1
                Else
                    If oCONCEPTOS.Item("61").Cap2 <> 0 Then
                        oCONCEPTOS.Item("61").Total = oCONCEPTOS.Item("61").Cap2
                    Else
                        If oCONCEPTOS.Item("61").Cap3 <> 0 Then
                            oCONCEPTOS.Item("61").Total = oCONCEPTOS.Item("61").Cap3
                        Else
                            ' Without a capture, 61 is half of 01A minus 65A. With 1000 and 200,
                            ' that gives 800. The result is saved to Cap1 and marked Capturado,
                            ' and an incidence is recorded.
                            oCONCEPTOS.Item("61").Total = iTotal - oCONCEPTOS.Item("65A").Total
                            oCONCEPTOS.Item("61").Cap1 = oCONCEPTOS.Item("61").Total
                            oCONCEPTOS.Item("61").Capturado = True
                            oCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End If

                ' CHEQ must already be calculated, because concept 50 is derived from it.
                If oCONCEPTOS.Item("50").Cap1 <> 0 Then
                    ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ from it into
                    ' Total; then it is recorded as a captured incidence.
                    oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap1 - oCONCEPTOS.Item("CHEQ").Total
                    oCONCEPTOS.Item("50").Capturado = True
                    oCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                Else
                    If oCONCEPTOS.Item("50").Cap2 <> 0 Then
                        oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap2
                    Else
                        If oCONCEPTOS.Item("50").Cap3 <> 0 Then
                            oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap3
                        Else
                            ' Without a capture, 50 is 61 minus CHEQ. With 800 and 300, that gives
                            ' 500, and Cap1 keeps the 800. This relies on 61 having been set above.
                            oCONCEPTOS.Item("50").Cap1 = oCONCEPTOS.Item("61").Total
                            oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap1 - oCONCEPTOS.Item("CHEQ").Total
                            oCONCEPTOS.Item("50").Capturado = True
                            oCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recorre los conceptos de IETU
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto trabajador</param>
    ''' <param name="mPERIODO">Objeto  periodo</param>
    ''' <param name="mCONCEPTOS">Objeto coleccion de conceptos</param>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            For Each oCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, oCONCEPTO.Clave.Trim, CompareMethod.Binary) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                             ByVal Operacion As String)
        Dim oCONCEPTO As CLS_CONCEPTO

        Try
            For Each oCONCEPTO In mCONCEPTOS
                ' Only perceptions whose total is still zero are filled, so a total set by an
                ' earlier formula is kept.
                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And oCONCEPTO.Total = 0 Then
                    If oCONCEPTO.Capturado Then
                        ' Among the captures, the first non-zero one is used, checked in the order
                        ' Cap1, Cap2, Cap3.
                        If Not oCONCEPTO.Cap1 = 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        Else
                            If Not oCONCEPTO.Cap2 = 0 Then
                                oCONCEPTO.Total = oCONCEPTO.Cap2
                            Else
                                If Not oCONCEPTO.Cap3 = 0 Then
                                    oCONCEPTO.Total = oCONCEPTO.Cap3
                                Else
                                    oCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    End If
                    ' Every zero-total perception has its exempt part reset. The taxed part equals
                    ' the total only when ClaseCon is exactly "NORMAL", with case counting.
                    oCONCEPTO.Exento = 0
                    oCONCEPTO.Gravado = IIf(oCONCEPTO.ClaseCon = "NORMAL", oCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS( _
                             ByVal mCONCEPTO As CLS_CONCEPTO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part (Total minus Exento) is added to PGR1, PGR2 or PGR3 for Reglamento
            ' 80, 86 or 79. Other values add nothing. The targets accumulate, so the caller resets
            ' them.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal AplicaSaldos As Boolean, _
                                   ByVal Operacion As String)
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            For Each oCONCEPTO In mCONCEPTOS
                ' Unlike perceptions, every deduction is processed, whatever its current total.
                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If oCONCEPTO.Capturado Then
                        If Not oCONCEPTO.Cap1 = 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        Else
                            If Not oCONCEPTO.Cap2 = 0 Then
                                oCONCEPTO.Total = oCONCEPTO.Cap2
                            Else
                                If Not oCONCEPTO.Cap3 = 0 Then
                                    oCONCEPTO.Total = oCONCEPTO.Cap3
                                Else
                                    oCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' Balances are applied only to uncaptured deductions, and only when
                        ' AplicaSaldos is set and the concept keeps a balance.
                        If AplicaSaldos Then
                            If oCONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are never exempt or taxed, so both parts are forced to zero.
                    oCONCEPTO.Exento = 0
                    oCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim iPaso As String
        Dim iDias As Integer
        Dim dFecha As Date
        Dim iMes As Integer
        Dim iDia As Integer

        ' The date string is built day first, so Convert.ToDateTime relies on a culture that reads
        ' day/month/year.
        iMes = FechaIngreso.Month
        iDia = FechaIngreso.Day

        ' A hire date on 29 February falls back to 28 February in a non-leap year, which avoids an
        ' invalid date.
        If (iMes = 2) And (iDia = 29) Then
            If Not DateTime.IsLeapYear(System.DateTime.Now.Year) Then
                iPaso = CStr(iDia - 1) & "/" & CStr(iMes) & "/" & System.DateTime.Now.Year.ToString
            Else
                iPaso = CStr(iDia) & "/" & CStr(iMes) & "/" & System.DateTime.Now.Year.ToString
            End If
        Else
            iPaso = CStr(iDia) & "/" & CStr(iMes) & "/" & System.DateTime.Now.Year.ToString
        End If

        dFecha = Convert.ToDateTime(iPaso)
        ' The difference is counted in days from this year's anniversary to now.
        iDias = DateDiff(DateInterval.Day, dFecha, System.DateTime.Now)

        ' When this year's anniversary is not yet at least a day behind, the previous year's
        ' anniversary is returned. The same 29 February fallback applies to that year.
        If Not (iDias > 0) Then
            If (iMes = 2) And (iDia = 29) Then
                If Not DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then
                    iPaso = CStr(iDia - 1) & "/" & CStr(iMes) & "/" & CStr(System.DateTime.Now.Year - 1)
                Else
                    iPaso = CStr(iDia) & "/" & CStr(iMes) & "/" & CStr(System.DateTime.Now.Year - 1)
                End If
            Else
                iPaso = CStr(iDia) & "/" & CStr(iMes) & "/" & CStr(System.DateTime.Now.Year - 1)
            End If
            dFecha = Convert.ToDateTime(iPaso)
        End If

        Return dFecha

    End Function

End Class
