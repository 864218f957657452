Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO
    '
    'DE AQUI EMPIEZAN LAS FUNCIONES DE DEDUCCIONES
    '
    '1.‐PERCEPCIONES  PERCEPCIONES
    '2.‐OTROS PAGOS  DEDUCCIONES
    '3.‐PERCEPCION GRAVADA PGR1
    '4.‐C / GRAVADA CON SUBSIDIO  B_PGR1
    '5.‐PERCEPCION GRAVADA PGR8
    '6.‐C / GRAVADA CON SUBSIDIO  B_PGR8
    '7.‐DEDUCCIONES  DEDUCCIONES
    '8.‐IMPORTE DE CHEQUE  CHEQ
    '9.‐IMPORTE POR CHEQ1  CHEQ1
    '10.‐IMPORTE EN EFECTIVO TOTA
    '11.-PERCEPCIÓN 2% S N
    '12.-BASE 2% EXTRA
    '13.‐IMPORTE DE CHEQUE  CHEQ
    '14.‐IMPORTE EN EFECTIVO  TOTA
    '15.‐EXENTO    EXEN
    '16.‐EXENTO DEDU  EXNDE

    '/////////////////////////////////////////////////////////////////////// FUNCION DEL DEDUCCIONES
    '1.‐PERCEPCIONES  PERC
    '2.-OTROS PAGOS   DEDUCCIONES
    'Deducciones           =   DEDU
    '////////////////////////////////////////////////////////////////////////
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Errors are shown and swallowed, so totals may be left partly updated while calculation
        ' continues.
        Try
            ' The reset is needed because the loop accumulates with +=; without it a recalculation
            ' would add onto the previous total.
            mCONCEPTOS.Item("DEDU").Total = 0.0
            Dim oConcepto As CLS_CONCEPTO
            For Each oConcepto In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim = "D" And oConcepto.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += oConcepto.Total
                End If
            Next

        Catch err As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & err.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////FUNCION PARA LA NOMINA ELECTRONICA
    '13.‐IMPORTE DE CHEQUE    CHEQ
    '14.‐IMPORTE EN EFECTIVO  TOTA
    'CHEQ = CHEQ1 - CHEQ2
    'TOTA = CHEQ3 - PGR3 - TOTA2
    'TARJ % Tarjeta electrónica
    'Aplica cuando el trabajador tiene forma de pago TARJETA
    'CHEQ % Cheque
    'Aplica cuando el trabajador tiene forma de pago CHEQUE
    '//////////////////////////////////////////////////////////////////////////////
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            oConceptos = mCONCEPTOS
            ' PERC and DEDU must already be computed for this period, because their current totals
            ' are read here.
            Dim ldTotal As Double = oConceptos.Item("PERC").Total - oConceptos.Item("DEDU").Total
            oConceptos.Item("CHEQ").Total = 0.0
            oConceptos.Item("TOTA").Total = 0.0
            oConceptos.Item("TARJ").Total = 0.0
            ' Comparison is trimmed and case-insensitive. Any other payment type leaves TARJ, CHEQ
            ' and TOTA all at zero.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                oConceptos.Item("TARJ").Total = ldTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                oConceptos.Item("CHEQ").Total = ldTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                oConceptos.Item("TOTA").Total = ldTotal
            End If
        Catch err As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & err.Message)
        End Try
    End Function
    '/////////////////////////////////////////////////////////////////////////////////////////////
    '13.‐IMPORTE DE CHEQUE    CHEQ
    '14.‐IMPORTE EN EFECTIVO  TOTA
    'CHEQ = CHEQ1 - CHEQ2
    'TOTA = CHEQ3 - PGR3 - TOTA2
    'TARJ % Tarjeta electrónica
    'Aplica cuando el trabajador tiene forma de pago TARJETA
    'CHEQ % Cheque
    'Aplica cuando el trabajador tiene forma de pago CHEQUE
    '///////////////////////////////////////////////////////////////////////////////////////////////
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodo As CLS_PERIODO
            Dim li_Resultado As Integer
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            'aqui se crea el sobregiro si es de deducciones mayor que percepciones 
            'se inserta en la incidencia con clave SGIRO
            Dim ldTotal As Double = oConceptos.Item("PERC").Total - oConceptos.Item("DEDU").Total
            ' An overdraft is recorded only when DEDU is nonzero; CreaSobreGiro gets the signed
            ' net even when it is positive. When DEDU is zero, SGIRO keeps its earlier value.
            ' Example: PERC 800 and DEDU 1000 give a net of -200, so SGIRO is 200.
            If oConceptos.Item("DEDU").Total <> 0 Then
                li_Resultado = CLS_CONCEPTO.CreaSobreGiro(oTrabajador.Clave.Trim, oPeriodo.SecuenciaActual, ldTotal, oPeriodo.Clave.Trim)
                If ldTotal < 0 Then
                    Dim ldImporteSobreGiro As Double = ldTotal * -1
                    oConceptos.Item("SGIRO").Total = ldImporteSobreGiro
                Else
                    oConceptos.Item("SGIRO").Total = 0
                End If
            End If
            oConceptos.Item("CHEQ").Total = 0.0
            oConceptos.Item("TOTA").Total = 0.0
            oConceptos.Item("TARJ").Total = 0.0
            ' The net is assigned even when negative, so with the -200 example the card, cheque or
            ' cash amount is -200 while SGIRO holds 200.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                oConceptos.Item("TARJ").Total = ldTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                oConceptos.Item("CHEQ").Total = ldTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                oConceptos.Item("TOTA").Total = ldTotal
            End If
        Catch err As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & err.Message)
        End Try
    End Function
    '//////////////////////////////////////////////////////////////////////////////75.‐CHEQUE MONEDA EXTRANJERA CHEQ1
    '13.‐IMPORTE DE CHEQUE    CHEQ
    '14.‐IMPORTE EN EFECTIVO  TOTA
    'CHEQ = CHEQ1 - CHEQ2
    'TOTA = CHEQ3 - PGR3 - TOTA2
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim oConceptos As CLS_COLLECTION_CONCEPTOS
                oConceptos = mCONCEPTOS
                ' This uses 51, 59, 65 and REDO, not DEDU. For any payment type other than card or
                ' cheque, CHEQ1 is left unchanged.
                oConceptos.Item("CHEQ1").Total = oConceptos.Item("PERC").Total - (oConceptos.Item("51").Total + oConceptos.Item("59").Total + oConceptos.Item("65").Total + oConceptos.Item("REDO").Total)
            End If
        Catch err As Exception
            MessageBox.Show("c_CHEQ1_ : " & err.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim oConceptos As CLS_COLLECTION_CONCEPTOS
                oConceptos = mCONCEPTOS
                oConceptos.Item("TOTA").Total = oConceptos.Item("PERC").Total - oConceptos.Item("DEDU").Total
            End If
        Catch err As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & err.Message)
        End Try
    End Function
    '
    '16.‐EXENTO    EXEN
    '17.‐EXENTO DEDU  EXNDE
    'EXEN = Exento() + 49
    'EXDED=EXED * FactorSubcidio / 100
    'EXNDE = Exento() - EXDED
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            Dim oConcepto As CLS_CONCEPTO
            oConceptos = mCONCEPTOS
            Dim Exento As Double = 0.0
            For Each oConcepto In oConceptos
                ' And binds tighter than Or, so concept 49 always adds its Exento, whatever its
                ' type or total; other concepts count only when they are type P with a nonzero
                ' total.
                If oConcepto.TipoConcepto.Trim = "P" And oConcepto.Total <> 0 Or oConcepto.Clave.Trim = "49" Then
                    Exento += oConcepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = Exento
        Catch err As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & err.Message)
        End Try
    End Function
    '17 Exento Deducible
    'EXEN = Exento() + 49
    'EXDED=EXED * FactorSubcidio / 100
    'EXNDE = Exento() - EXDED
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS
            oConceptos = mCONCEPTOS
            ' When the factor is zero, EXDED and EXNDE are not reset and keep any earlier value.
            If Not gPARAMS02.FactorSubcidio = 0 Then
                Dim factor As Double = gPARAMS02.FactorSubcidio / 100
                ' EXEN must be computed first. Example: EXEN 1000 with a factor of 30 gives EXDED
                ' 300 and EXNDE 700.
                Dim ExenDed As Double = oConceptos.Item("EXEN").Total * factor
                Dim ExenNoDed As Double = oConceptos.Item("EXEN").Total - ExenDed
                oConceptos.Item("EXDED").Total = ExenDed
                oConceptos.Item("EXNDE").Total = ExenNoDed
            End If
        Catch err As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & err.Message)
        End Try
    End Function
    '////////////////////////////////////////////////////////////////////////////TERMINA FUNCION NOMINA ELECTRONICA
    '6.‐PERCEPCION GRAVADA PGR1
    '7.‐C / GRAVADA CON SUBSIDIO  B_PGR1
    '8.‐PERCEPCION GRAVADA PGR8
    '9.‐C / GRAVADA CON SUBSIDIO  B_PGR8
    '////////////////////////////////////////////////////////////////////////////
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch err As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & err.Message)
        End Try

    End Function
    '10.-PERCEPCIÓN 2% S N ( Nuevo Calculo)
    '   Esta formula se integra en base a los datos que tenemos en el Catálogo de Parámetros donde se define el factor a utilizar, recuerda que están los siguientes:

    '      2% Sobre Nomina%, 
    'Conceptos con 2% s/n (Indica cuáles de los primeros 16 conceptos son considerados en la sección de "2% sobre nómina" de la Declaración Anual, al capturarse aquí los datos para su cálculo.)"
    '   Debes capturar la clave de los conceptos a considerar de los primeros 16 conceptos (Percepciones), separando por coma cada concepto.

    '   Un ejemplo : 01,02,03,04,05, siempre terminar con una coma.
    '   Una vez que definiste cuales son los conceptos a considerar para el 2%, la fórmula buscará dentro de los conceptos tipo Percepciones que 
    '   tengan registrado Importe y Marcados los que estén dentro del parámetro y el resultado lo calcula como FACTOR de 2% x Importe.

    '   Adicionalmente, hay que poner la formula para generar la Base 2% Extra que esta formada por los mismos conceptos 
    '   a considerar en el Parámetro y que tengan Importe los trabajadores en el catálogo PGR1.

    '      2% Sobre Nómina%, 
    'Conceptos con 2% s/n (Indica cuáles de los primeros 16 conceptos son considerados en la sección de "2% sobre nómina" de la Declaración Anual, al capturarse aquí los datos para su cálculo.)"
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("2%SN").Total = 0.0
            mCONCEPTOS.Item("B2%N").Total = 0.0
            mCONCEPTOS.Item("BIETU").Total = 0.0
            Dim oConcepto As CLS_CONCEPTO
            Dim lsConcepto As String
            For Each oConcepto In mCONCEPTOS
                lsConcepto = oConcepto.Clave.Trim & ","
                ' Each key is searched with a comma appended, so every entry in Conceptos2pSn must
                ' be followed by a comma, including the last. Example: with "01,02,03," the key 03
                ' is found as "03,", but with "01,02,03" it is not.
                If InStr(gPARAMS02.Conceptos2pSn, lsConcepto) And oConcepto.TipoConcepto.Trim = "P" And oConcepto.Total <> 0 And oConcepto.Totaliza Then

                    ' The factor is multiplied as stored, not divided by 100 as FactorSubcidio is.
                    ' Example: a total of 1000 with a factor of 0.02 adds 20 to 2%SN and 1000 to
                    ' B2%N.
                    mCONCEPTOS.Item("2%SN").Total += (oConcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += oConcepto.Total
                End If
                ' BASE:CONCEPTOS_PARA IETU
                If InStr(gPARAMS02.ConceptosIETU, oConcepto.Clave.Trim) Then
                    mCONCEPTOS.Item("BIETU").Total += oConcepto.Total
                End If
            Next
        Catch err As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & err.Message)
        End Try

    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Guarda los dias de incapacidad del Trabajador
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            ' Guarda los dias de ausentismo del Trabajador
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Any payment type other than card or cheque, including an unknown one, clears TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0.0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0.0
            End If

        Catch err As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & err.Message)
        End Try
    End Function
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim nAusen As Integer = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            Dim total50cheq As Double = oConceptos.Item("50").Total

            Dim total50 As Double

            If oConceptos.Item("01A").Cap1 <> 0 Or oConceptos.Item("01A").Cap2 <> 0 Or oConceptos.Item("01A").Cap3 <> 0 Then

                ' Cap1 takes precedence over Cap3. When only Cap2 is set, 01A keeps its earlier
                ' total and total50 stays 0, so a defaulted 61 becomes -65A.
                If oConceptos.Item("01A").Cap1 <> 0 Then ' signo x diferencia de cambio
                    oConceptos.Item("01A").Total = oConceptos.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    ' Example: Cap1 100 with TipoCambio 20 gives a 01A total of 2000 and total50
                    ' of 1000.
                    total50 = oConceptos.Item("01A").Total / 2
                ElseIf oConceptos.Item("01A").Cap3 <> 0 Then
                    oConceptos.Item("01A").Total = oConceptos.Item("01A").Cap3
                    total50 = oConceptos.Item("01A").Total / 2
                End If

                If oConceptos.Item("61").Cap1 <> 0 Then 'Veces que debe viajar en Avion
                    oConceptos.Item("61").Total = oConceptos.Item("61").Cap1

                ElseIf oConceptos.Item("61").Cap2 <> 0 Then 'Veces que debe viajar en Avion
                    oConceptos.Item("61").Total = oConceptos.Item("61").Cap2

                ElseIf oConceptos.Item("61").Cap3 <> 0 Then 'Veces que debe viajar en Avion
                    oConceptos.Item("61").Total = oConceptos.Item("61").Cap3

                Else 'si no hay dato capturado
                    ' With no capture, 61 defaults to half of 01A minus 65A. It is stored in Cap1
                    ' and marked Capturado, so a later run takes the Cap1 branch instead of
                    ' recomputing.
                    oConceptos.Item("61").Total = total50 - oConceptos.Item("65A").Total
                    oConceptos.Item("61").Cap1 = oConceptos.Item("61").Total 'Veces que debe viajar en Avion
                    oConceptos.Item("61").Capturado = True
                    oConceptos.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If oConceptos.Item("50").Cap1 <> 0 Then   'Cheque divisas extranjeras
                    ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ from it into
                    ' Total, so CHEQ must be final before this runs.
                    oConceptos.Item("50").Total = oConceptos.Item("50").Cap1 - oConceptos.Item("CHEQ").Total
                    oConceptos.Item("50").Capturado = True
                    oConceptos.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf oConceptos.Item("50").Cap2 <> 0 Then   'Cheque divisas extranjeras
                    oConceptos.Item("50").Total = oConceptos.Item("50").Cap2

                ElseIf oConceptos.Item("50").Cap3 <> 0 Then   'Cheque divisas extranjeras
                    oConceptos.Item("50").Total = oConceptos.Item("50").Cap3
                Else 'Si no hay Dato Capturado 
                    ' The default cheque amount is the final 61 minus CHEQ, so 61 must be settled
                    ' above first.
                    oConceptos.Item("50").Cap1 = oConceptos.Item("61").Total
                    oConceptos.Item("50").Total = oConceptos.Item("50").Cap1 - oConceptos.Item("CHEQ").Total
                    oConceptos.Item("50").Capturado = True
                    oConceptos.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & err.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oConcepto As CLS_CONCEPTO
            For Each oConcepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, oConcepto.Clave.Trim) Then
                End If
            Next
        Catch err As Exception
            MessageBox.Show("c_IETU() : " & err.Message)
        End Try
    End Function

    '
    '
    '////////////////////////////////////
    '
    ' SE CONSIDERA UNA SECCION PARA LAS FUNCIONES PROTEGIDAS DE ESTA CLASE
    '
    '////////////////////////////////////
    '
    '
    Protected Sub fnAplicaPercepciones( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    , ByVal Operacion As String _
    )
        Try
            Dim oConcepto As CLS_CONCEPTO
            For Each oConcepto In mCONCEPTOS
                ' Only percepciones whose total is still zero are filled, taking Cap1, then Cap2,
                ' then Cap3. Exento is cleared for these even when nothing was captured.
                If oConcepto.TipoConcepto.Trim.ToUpper = "P" And oConcepto.Total = 0.0 Then
                    If oConcepto.Capturado Then
                        If oConcepto.Cap1 <> 0.0 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 <> 0.0 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 <> 0.0 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0.0
                        End If
                    End If
                    oConcepto.Exento = 0.0
                    ' Only an exact, case-sensitive "NORMAL" class counts as taxable; any other
                    ' class gets Gravado 0.
                    oConcepto.Gravado = IIf(oConcepto.ClaseCon = "NORMAL", oConcepto.Total, 0)
                End If
            Next
        Catch err As Exception
            MessageBox.Show("fnAplicaPercepciones : " & err.Message)
        End Try
    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part (Total minus Exento) is accumulated, so PGR1 to PGR3 must be reset
            ' by the caller before a run. Any other Reglamento value adds nothing.
            Select Case mCONCEPTO.Reglamento
                Case 80 ' igual a "Pr"
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 ' igual a "V"
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 'igual a "oT"
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch err As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & err.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    , ByVal AplicaSaldos As Boolean _
    , ByVal Operacion As String _
    )
        Try
            Dim oConcepto As CLS_CONCEPTO
            For Each oConcepto In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured deductions take Cap1, then Cap2, then Cap3. Uncaptured ones change
                    ' only through the balance calculation, and only when AplicaSaldos is set and
                    ' the concept manages balances. Otherwise their total is kept.
                    If oConcepto.Capturado Then
                        If oConcepto.Cap1 <> 0.0 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 <> 0.0 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 <> 0.0 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0.0
                        End If
                    Else
                        ' Aplica Saldos
                        If AplicaSaldos Then
                            If oConcepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(oConcepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts.
                    oConcepto.Exento = 0.0
                    oConcepto.Gravado = 0
                End If
            Next
        Catch err As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & err.Message)
        End Try
    End Sub
    '
    'FUNCIONES DE USO GENERAL
    '
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Fecha As String
        Dim Mes As Integer
        Dim Dia As Integer
        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day
        ' A 29 February hiring date becomes 28 February in a non-leap year, so the parsed date is
        ' always valid.
        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                Fecha = CStr(Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
            Else
                Fecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If
        Else
            Fecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If
        ' The string is built day/month/year and parsed with the current culture, so the culture
        ' must read dates day-first.
        Dim FechaAniv As Date = Convert.ToDateTime(Fecha)
        Dim Treal As Integer
        Treal = CInt(DateDiff(DateInterval.Day, FechaAniv, Date.Now))
        ' Only an anniversary already past this year is returned. Example: hired 15 March, today
        ' 10 March 2024, so the result is 15 March 2023.
        If Treal > 0 Then
            Return FechaAniv
        Else
            If Mes = 2 And Dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    Fecha = CStr(Dia - 1) & "/" & Mes & "/" & CStr(Date.Now.Year - 1)
                Else
                    Fecha = Dia & "/" & Mes & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                Fecha = Dia & "/" & Mes & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(Fecha)
        End If
    End Function
End Class
