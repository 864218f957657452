' Payroll formula routines that share the concept collection passed in by the caller. Each public
' routine reads other concepts' totals by key, such as PERC, DEDU, CHEQ or EXEN, and writes its
' result back into the same collection, so the result of one routine depends on what ran before
' it. The summaries PERC and DEDU must be filled before the net-pay routines subtract them, EXEN
' must be filled before c_EXEN_DEDUCIBLE_, and CHEQ must be set before c_01A_DIVISAS_EXTRANJERAS_.
' The functions return no value, so callers see results only in the collection. The protected subs
' set perception and deduction totals from captured values or balances before the summaries add
' them up.
#Region "Imports"


Imports LORVAVEX.ESPIRIT.MOD_COLECCIONES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports CLS_TABLAS = LORVAVEX.ESPIRIT.LORVAVEX_TABLAS
Imports CLS_CONSULTAS = LORVAVEX.ESPIRIT.LORVAVEX_CONSULTAS
Imports CLS_CONSTANTES = LORVAVEX.ESPIRIT.LORVAVEX_CONSTANTES

#End Region

Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Provision equal to 0.02 of SueldoIntegrado per day worked. Days worked are the period days,
    ''' plus one extra day in some 31-day months, less the absence days held in DAUS. For example,
    ''' SueldoIntegrado 500, 15 period days, the extra day and 2 absence days give 500 * (15 + 1 -
    ''' 2) * 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _PERIODO As CLS_PERIODO
        Dim _Total As Double
        Dim _Dias_Mes As Integer
        Dim _Dias_Ausente As Integer
        Dim _Ausente As Integer
        Try
            _CONCEPTOS = mCONCEPTOS
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO
            ' Only compared with 31 below, so only the length of the month of the period's start
            ' date matters.
            _Dias_Mes = Date.DaysInMonth(Year(_PERIODO.FechaInicial), Month(_PERIODO.FechaInicial))
            _Ausente = 0
            ' All five conditions must hold: a 31-day month, a Categoria starting with Q, the
            ' period ending the month, a worker type starting with C, and PagoConfianza enabled.
            ' VB's And evaluates every operand, so each property is read even when an earlier test
            ' is already false.
            If _Dias_Mes = 31 And Mid(_PERIODO.Categoria, 1, 1) = "Q" And _PERIODO.IsMesFin And Mid(_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                _Ausente = 1
            End If
            ' DAUS must already hold the absence days, as c_NO_CALCULADO_INCAPACITADO writes it.
            ' Its Double total is converted implicitly into an Integer here.
            _Dias_Ausente = _CONCEPTOS.Item("DAUS").Total

            _Total = mTRABAJADOR.SueldoIntegrado * (_PERIODO.Dias + _Ausente - _Dias_Ausente) * 0.02
            _CONCEPTOS.Item("SAR").Total = _Total

        Catch ex As Exception
            ' Every routine catches any exception, such as a key missing from the collection, and
            ' shows it instead of propagating it, so totals assigned before the failing line stay
            ' in place.
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to the fixed 210 only for an active worker of type SAB in company 003 and branch
    ''' 043. In every other case AYDE is not touched, so any earlier value stays.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _TRABAJADOR As CLS_TRABAJADORc

        Try
            _CONCEPTOS = mCONCEPTOS
            _TRABAJADOR = mTRABAJADOR
            If _TRABAJADOR.Activo Then
                If _TRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If _TRABAJADOR.ClaveCompania.Trim = "003" And _
                        _TRABAJADOR.ClaveSucursal.Trim = "043" Then
                        _CONCEPTOS.Item("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds two sums over the perceptions (type P). PERC adds those marked Totaliza, and NOGR
    ''' adds those of class AJUSTE whether or not they are marked Totaliza. Both are reset first, so
    ''' running the routine again does not add twice.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            ' Each concept's Total is read as it stands, so every perception must be computed
            ' before this loop runs.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU as the sum of the deductions (type D) marked Totaliza, starting from zero so a
    ''' rerun does not accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay PERC minus DEDU goes into exactly one of TARJ, CHEQ or TOTA, chosen by TipoPago
    ''' ignoring case and surrounding spaces. All three are zeroed first, so a pay type other than
    ''' TARJETA, CHEQUE or EFECTIVO leaves all three at zero. A negative net is stored as it is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _Total As Double

        Try
            _CONCEPTOS = mCONCEPTOS
            _Total = _CONCEPTOS.Item("PERC").Total - _CONCEPTOS.Item("DEDU").Total
            _CONCEPTOS.Item("CHEQ").Total = 0
            _CONCEPTOS.Item("TOTA").Total = 0
            _CONCEPTOS.Item("TARJ").Total = 0
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Then
                _CONCEPTOS.Item("TARJ").Total = _Total
            ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                _CONCEPTOS.Item("CHEQ").Total = _Total
            ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                _CONCEPTOS.Item("TOTA").Total = _Total
            End If


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing of PERC minus DEDU as c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step first.
    ''' When DEDU is not zero, CreaSobreGiro is called with the worker key, the period's current
    ''' sequence, the signed net and the period key. SGIRO receives the shortfall, for example PERC
    ''' 1000 and DEDU 1200 give a net of -200, SGIRO 200 and TARJ -200.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _Total As Double
        Dim _Resultado As Integer
        Dim _PERIODO As CLS_PERIODO
        Dim _TRABAJADOR As CLS_TRABAJADORc

        Try
            _CONCEPTOS = mCONCEPTOS
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO
            _Total = _CONCEPTOS.Item("PERC").Total - _CONCEPTOS.Item("DEDU").Total
            ' When DEDU is zero, SGIRO keeps whatever value it already had.
            If _CONCEPTOS.Item("DEDU").Total <> 0 Then
                _Resultado = CLS_CONCEPTO.CreaSobreGiro(_TRABAJADOR.Clave.Trim, _PERIODO.SecuenciaActual, _Total, _PERIODO.Clave.Trim)
                If _Total < 0 Then
                    Dim z As Double = _Total * -1
                    _CONCEPTOS.Item("SGIRO").Total = z
                Else
                    _CONCEPTOS.Item("SGIRO").Total = 0
                End If
            End If
            _CONCEPTOS.Item("CHEQ").Total = 0
            _CONCEPTOS.Item("TOTA").Total = 0
            _CONCEPTOS.Item("TARJ").Total = 0
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Then
                _CONCEPTOS.Item("TARJ").Total = _Total
            ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                _CONCEPTOS.Item("CHEQ").Total = _Total
            ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                _CONCEPTOS.Item("TOTA").Total = _Total
            End If


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque workers only, CHEQ1 is PERC less the sum of concepts 51, 59, 65 and REDO.
    ''' All five keys must exist in the collection. Cash workers' CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                _CONCEPTOS = mCONCEPTOS

                _CONCEPTOS.Item("CHEQ1").Total = _
                    _CONCEPTOS.Item("PERC").Total - ( _
                    _CONCEPTOS.Item("51").Total + _
                    _CONCEPTOS.Item("59").Total + _
                    _CONCEPTOS.Item("65").Total + _
                    _CONCEPTOS.Item("REDO").Total)

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash workers only, TOTA is PERC less DEDU. Other pay types leave TOTA as it is, unlike
    ''' c_CHEQ_NOMINA_ELECTRONICA_, which zeroes it.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                _CONCEPTOS = mCONCEPTOS

                _CONCEPTOS.Item("TOTA").Total = _
                    _CONCEPTOS.Item("PERC").Total - _CONCEPTOS.Item("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' EXEN is recomputed from scratch as the sum of the Exento amounts of perceptions with a
    ''' nonzero total. Concept 49 is always included, whatever its type or total. For example,
    ''' perceptions exempting 300 and 0, plus 49 exempting 50, give EXEN 350.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Exento As Double
        Dim _CLS_CONCEPTO As CLS_CONCEPTO

        Try
            Exento = 0
            For Each _CLS_CONCEPTO In mCONCEPTOS
                If (_CLS_CONCEPTO.TipoConcepto.Trim = "P" And _CLS_CONCEPTO.Total <> 0) Or (_CLS_CONCEPTO.Clave.Trim = "49") Then
                    Exento += _CLS_CONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = Exento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percentage. A factor of 40 with EXEN 1000 gives
    ''' EXDED 400 and EXNDE 600. With a factor of zero, both targets keep their previous values, and
    ''' EXEN must already be filled by c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Deducible As Double
        Dim NoDeducible As Double
        Dim tFactorSubcidio As Double

        Try
            _CONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                tFactorSubcidio = gPARAMS02.FactorSubcidio / 100
                Deducible = _CONCEPTOS.Item("EXEN").Total * tFactorSubcidio
                NoDeducible = _CONCEPTOS.Item("EXEN").Total - Deducible
                _CONCEPTOS.Item("EXDED").Total = Deducible
                _CONCEPTOS.Item("EXNDE").Total = NoDeducible
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces PGR1, PGR2 and PGR3 with the summed Gravado of the concepts under each of three
    ''' Reglamento values. Concepts under any other Reglamento are ignored. fnREGLAMENTO_IMPUESTOS
    ''' adds into the same three keys one concept at a time instead.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PGR1 As Double
        Dim PGR2 As Double
        Dim PGR3 As Double

        Try
            PGR1 = 0
            PGR2 = 0
            PGR3 = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case enlReglamento.Reglamento79
                        PGR1 += mCONCEPTO.Gravado
                    Case enlReglamento.Reglamento79_SALARIO_DIARIO_MINIMO
                        PGR2 += mCONCEPTO.Gravado
                    Case enlReglamento.Formulario
                        PGR3 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = PGR1
            mCONCEPTOS.Item("PGR2").Total = PGR2
            mCONCEPTOS.Item("PGR3").Total = PGR3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets and rebuilds three bases. B2%N sums the listed perceptions, 2%SN is that base times
    ''' _2PorcientoSobreNomina, and BIETU sums the concepts listed in ConceptosIETU. For example, a
    ''' factor of 0.03 and a listed perception of 1000 add 1000 to B2%N and 30 to 2%SN.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _Concepto As String

        Try
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The key, wrapped in commas, is searched in the comma-wrapped list without
                ' spaces, so only a whole key of Conceptos2pSn matches, the last one included.
                _Concepto = mCONCEPTO.Clave.Trim + ","
                ' InStr returns the match position, and any nonzero position counts as true. The
                ' concept must also be a perception with a nonzero total that is marked Totaliza.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & _Concepto) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                End If

                ' BIETU applies no check on type, total or Totaliza, so any listed concept,
                ' deductions included, adds to it.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, where
    ''' c_SAR_PROVISION_SAR_ reads DAUS. It then zeroes CHEQ for card or cheque workers and TOTA for
    ''' every other pay type, unknown ones included.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when 01A has at least one captured value. 01A becomes Cap1 times TipoCambio, or
    ''' else Cap3 as it is, and half of it is the default for 61. If only Cap2 is set, neither 01A
    ''' nor the half is assigned, and the half stays 0. For example, Cap1 100 at an exchange rate of
    ''' 17 gives 01A 1700 and a half of 850.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Total As Double
        Dim Alterna As Double
        Dim _Dias_Mes As Integer
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _PERIODO As CLS_PERIODO
        Dim _TRABAJADOR As CLS_TRABAJADORc

        Try
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO
            _CONCEPTOS = mCONCEPTOS

            _Dias_Mes = Date.DaysInMonth(Year(_PERIODO.FechaInicial), Month(_PERIODO.FechaInicial))

            Total = _CONCEPTOS.Item("50").Total
            If (_CONCEPTOS.Item("01A").Cap1 <> 0 Or _CONCEPTOS.Item("01A").Cap2 <> 0 Or _CONCEPTOS.Item("01A").Cap3 <> 0) Then
                If _CONCEPTOS.Item("01A").Cap1 <> 0 Then
                    _CONCEPTOS.Item("01A").Total = _CONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    Alterna = _CONCEPTOS.Item("01A").Total / 2
                ElseIf _CONCEPTOS.Item("01A").Cap3 <> 0 Then
                    _CONCEPTOS.Item("01A").Total = _CONCEPTOS.Item("01A").Cap3
                    Alterna = _CONCEPTOS.Item("01A").Total / 2
                End If

                ' A captured value for 61 wins, taken in the order Cap1, then Cap2, then Cap3.
                If _CONCEPTOS.Item("61").Cap1 <> 0 Then
                    _CONCEPTOS.Item("61").Total = _CONCEPTOS.Item("61").Cap1
                ElseIf _CONCEPTOS.Item("61").Cap2 <> 0 Then
                    _CONCEPTOS.Item("61").Total = _CONCEPTOS.Item("61").Cap2
                ElseIf _CONCEPTOS.Item("61").Cap3 <> 0 Then
                    _CONCEPTOS.Item("61").Total = _CONCEPTOS.Item("61").Cap3
                Else
                    ' The default 61 is half of 01A less 65A. It is saved as Cap1, marked captured
                    ' and recorded as an incidence for the worker, so a later run takes the Cap1
                    ' branch and keeps the value instead of recomputing it.
                    _CONCEPTOS.Item("61").Total = Alterna - _CONCEPTOS.Item("65A").Total
                    _CONCEPTOS.Item("61").Cap1 = _CONCEPTOS.Item("61").Total
                    _CONCEPTOS.Item("61").Capturado = True
                    _CONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' Cap1 of 50 holds the amount before CHEQ (the default below stores 61 there)
                ' and is kept as stored; the total is Cap1 less CHEQ, so a rerun subtracts CHEQ
                ' once. CHEQ must be set before this runs.
                If _CONCEPTOS.Item("50").Cap1 <> 0 Then
                    _CONCEPTOS.Item("50").Total = _CONCEPTOS.Item("50").Cap1 - _CONCEPTOS.Item("CHEQ").Total
                    _CONCEPTOS.Item("50").Capturado = True
                    _CONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf _CONCEPTOS.Item("50").Cap2 <> 0 Then
                    _CONCEPTOS.Item("50").Total = _CONCEPTOS.Item("50").Cap2
                ElseIf _CONCEPTOS.Item("50").Cap3 <> 0 Then
                    _CONCEPTOS.Item("50").Total = _CONCEPTOS.Item("50").Cap3
                Else
                    ' Same pattern for 50: 61 is stored as Cap1 and recorded as an incidence,
                    ' and 50 is 61 less CHEQ, for example 850 - 300 = 550.
                    _CONCEPTOS.Item("50").Cap1 = _CONCEPTOS.Item("61").Total
                    _CONCEPTOS.Item("50").Total = _CONCEPTOS.Item("50").Cap1 - _CONCEPTOS.Item("CHEQ").Total
                    _CONCEPTOS.Item("50").Capturado = True
                    _CONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills in perceptions whose Total is still zero. A captured concept takes its first nonzero
    ''' Cap value, checked in the order Cap1, Cap2, Cap3. Exento is set to 0, and Gravado equals
    ''' Total only when ClaseCon is exactly NORMAL. That compare is neither trimmed nor uppercased,
    ''' unlike the type test. Perceptions that already have a total are skipped, so their Exento and
    ''' Gravado stay as they are.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "P") And _
                   (mCONCEPTO.Total = 0) Then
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
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds this concept's taxable part, Total minus Exento, to the PGR bucket matching its
    ''' Reglamento. The bucket is never reset here, so the caller must zero it before the first
    ''' concept, or totals from an earlier run are added again.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case enlReglamento.Reglamento79
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case enlReglamento.Reglamento79_SALARIO_DIARIO_MINIMO
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case enlReglamento.Formulario
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles every deduction, whatever its current total. A captured deduction takes its first
    ''' nonzero Cap value, or 0 if none is set. An uncaptured deduction that keeps a balance is
    ''' computed by fnCALCULaSALDoCONCEPTo from the balances and the operation, but only when
    ''' AplicaSaldos is set. Any other deduction keeps its Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "D") Then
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
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' A deduction is never exempt or taxable, so both parts are cleared for each
                    ' one, including those whose Total was left unchanged.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

End Class
