' Computes payroll concepts for one worker in one period. Each public routine reads totals from
' the concept collection it is given, derives a value and writes it back into a named entry of
' that same collection, so results leave only through the collection. The routines depend on each
' other through those entries, so call order matters: PERC and DEDU feed the payment split (TARJ,
' CHEQ, TOTA); EXEN feeds the deductible split; the payment split feeds REMA, which the AEAD,
' AEBE, AEDE, AERE and AGMD routines then divide. Rates, key lists and the operating mode come
' from gPARAMS02. Each routine shows any exception in a message box and returns, keeping entries
' it has already written.
Option Strict Off
Option Explicit On

Imports System.Data
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT.AREA_SALDOS


Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

#Region "PROVISIONES PRIMA VACACIONAL"

    ''' <summary>
    ''' Looks up the worker's vacation days and premium percentage by worker type and seniority row.
    ''' The provision is days/365 × (DNOM + DPEND) × daily salary × percentage/100. For example, 12
    ''' days, DNOM+DPEND of 15, a daily salary of 400 and 25% give 12/365 × 15 × 400 × 0.25 ≈ 49.32.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vANTIGUEDAD, VDIAS As Integer, dFACTOR, PROV As Double
        Dim dREN As DataRow()
        Try
            cCONCEPTOS = mCONCEPTOS
            ' Completed years of service. The +1 puts a first-year worker on row 1, and someone
            ' hired in December with a period ending the next January is still on row 1.
            vANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dREN = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim _
                                                                  & "' AND antiguedad = '" & vANTIGUEDAD & "'")
            ' Starting at zero means a worker type or seniority with no table row writes 0 to
            ' PROPV rather than keeping a stale value.
            PROV = 0
            If dREN.Length > 0 Then
                ' Only the first matching row is used if the table holds more than one for the
                ' same type and seniority.
                VDIAS = dREN(0)("dias_vacaciones")
                dFACTOR = dREN(0)("porcentaje_prima")
                PROV = (VDIAS / 365 * (cCONCEPTOS("DNOM").Total + cCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (dFACTOR / 100)
            End If
            cCONCEPTOS("PROPV").Total = PROV
        Catch EXC_ As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & EXC_.Message)
        End Try
    End Function
#End Region

#Region "PROVISION SAR"

    ''' <summary>
    ''' The SAR provision is 2% of the integrated salary over the days actually worked. For example,
    ''' 500 × (15 period days − 3 absent) × 0.02 = 120.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_AUS As Integer, PROV As Double
        Try
            cCONCEPTOS = mCONCEPTOS
            ' DAUS is stored into an Integer, so a fractional absence total is rounded before the
            ' subtraction.
            DIAS_AUS = cCONCEPTOS("DAUS").Total
            PROV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DIAS_AUS) * 0.02
            ' When absences exceed the period's days the product is negative; this clamps it to
            ' zero.
            PROV = IIf(PROV <= 0, 0, PROV)
            cCONCEPTOS("SAR").Total = PROV
        Catch EXC_ As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & EXC_.Message)
        End Try
    End Function
#End Region

#Region "APOYO DE AYUDA DEPORTES"
    ''' <summary>
    ''' Sets a fixed 210 only for an active worker of type SAB in company 003 and branch 043. For
    ''' everyone else AYDE is not reset, so it keeps whatever value it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            cCONCEPTOS = mCONCEPTOS

            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                            cCONCEPTOS("AYDE").Total = 210.0
                        End If
                    End If
                End If
            End With


        Catch EXC_ As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & EXC_.Message)
        End Try
    End Function

#End Region

#Region "PERCEPCIONES DEDUCCIONES"
    ''' <summary>
    ''' PERC sums every perception (type P) flagged Totaliza. NOGR separately sums perceptions of
    ''' class AJUSTE whether or not they are flagged, so one concept can count toward both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both accumulators are cleared first so that repeated calculations of the same worker
            ' do not add onto earlier sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each CON_ As CLS_CONCEPTO In mCONCEPTOS
                If CON_.TipoConcepto.Trim = "P" And CON_.Totaliza Then
                    mCONCEPTOS("PERC").Total += CON_.Total
                End If
                If CON_.TipoConcepto.Trim = "P" And CON_.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += CON_.Total
                End If
            Next
        Catch EXC_ As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & EXC_.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the perceptions sum for deductions: DEDU is cleared, then every type D concept
    ''' flagged Totaliza is added.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each CON_ As CLS_CONCEPTO In mCONCEPTOS
                If CON_.TipoConcepto.Trim = "D" And CON_.Totaliza Then
                    mCONCEPTOS("DEDU").Total += CON_.Total
                End If
            Next
        Catch EXC_ As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & EXC_.Message)
        End Try
    End Function

#End Region

#Region "CHEQUE con tipo Nómina Electrónica"

    ''' <summary>
    ''' The net pay PERC − DEDU goes entirely to one payment entry chosen by payment type, compared
    ''' without regard to case. The other two are zeroed, and an unrecognised payment type leaves
    ''' all three at zero. A negative net is written unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nPERCEPCIONES As Double

        Try
            cCONCEPTOS = mCONCEPTOS
            nPERCEPCIONES = cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total

            cCONCEPTOS("CHEQ").Total = 0
            cCONCEPTOS("TOTA").Total = 0
            cCONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                cCONCEPTOS("TARJ").Total = nPERCEPCIONES
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                cCONCEPTOS("CHEQ").Total = nPERCEPCIONES
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                cCONCEPTOS("TOTA").Total = nPERCEPCIONES
            End If
        Catch EXC_ As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & EXC_.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Works like the routine above, and also handles overdraft when there are deductions. If DEDU
    ''' is nonzero it calls CreaSobreGiro with the worker key, the period's current sequence, the
    ''' net and the period key. SGIRO then gets the shortfall as a positive amount. For example,
    ''' PERC 1000 and DEDU 1200 give a net of −200, SGIRO of 200 and a payment entry of −200. When
    ''' DEDU is zero, SGIRO is left as it was.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nPERCEPCIONES As Double
        Dim nSG As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim nSOBREGIRO As Double
        Dim cTRAB As CLS_TRABAJADORc

        Try
            cCONCEPTOS = mCONCEPTOS
            cTRAB = mTRABAJADOR
            cPERIODO = mPERIODO
            nPERCEPCIONES = cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total
            If cCONCEPTOS("DEDU").Total <> 0 Then
                nSG = CLS_CONCEPTO.CreaSobreGiro(cTRAB.Clave.Trim, cPERIODO.SecuenciaActual, nPERCEPCIONES, cPERIODO.Clave.Trim)
                If nPERCEPCIONES < 0 Then
                    nSOBREGIRO = nPERCEPCIONES * -1
                    cCONCEPTOS("SGIRO").Total = nSOBREGIRO
                Else
                    cCONCEPTOS("SGIRO").Total = 0
                End If
            End If

            cCONCEPTOS("CHEQ").Total = 0
            cCONCEPTOS("TOTA").Total = 0
            cCONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                cCONCEPTOS("TARJ").Total = nPERCEPCIONES
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                cCONCEPTOS("CHEQ").Total = nPERCEPCIONES
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                cCONCEPTOS("TOTA").Total = nPERCEPCIONES
            End If
        Catch EXC_ As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & EXC_.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque payment: CHEQ1 is PERC minus concepts 51, 59, 65 and REDO, not minus
    ''' DEDU. For cash payment CHEQ1 is not touched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                cCONCEPTOS = mCONCEPTOS
                cCONCEPTOS("CHEQ1").Total = cCONCEPTOS("PERC").Total - (cCONCEPTOS("51").Total + cCONCEPTOS("59").Total + cCONCEPTOS("65").Total + cCONCEPTOS("REDO").Total)
            End If
        Catch EXC_ As Exception
            MessageBox.Show("c_CHEQ1_ : " & EXC_.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for cash payment: TOTA becomes PERC − DEDU. For other payment types TOTA keeps its
    ''' prior value, because nothing here zeroes it.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                cCONCEPTOS = mCONCEPTOS
                cCONCEPTOS("TOTA").Total = cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total
            End If
        Catch EXC_ As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & EXC_.Message)
        End Try
    End Function

#Region "EXENTOS"

    ''' <summary>
    ''' Adds up the exempt part of every perception with a nonzero total. Concept 49 is always
    ''' included whatever its type or total, because the Or is outside the perception test.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vEXEN As Double
        Dim cCON_ As CLS_CONCEPTO
        Try
            vEXEN = 0
            For Each cCON_ In mCONCEPTOS
                If (cCON_.TipoConcepto.Trim = "P" And cCON_.Total <> 0) Or cCON_.Clave.Trim = "49" Then
                    vEXEN += cCON_.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = vEXEN
        Catch EXC_ As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & EXC_.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the subsidy factor, given as a percentage. For example, EXEN 800 and a factor
    ''' of 30 give EXDED 240 and EXNDE 560. With a factor of zero, neither entry is written.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            cCONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim vEXDE, VNDE As Double
                Dim vPORC As Double = gPARAMS02.FactorSubcidio / 100

                vEXDE = cCONCEPTOS("EXEN").Total * vPORC
                VNDE = cCONCEPTOS("EXEN").Total - vEXDE
                cCONCEPTOS("EXDED").Total = vEXDE
                cCONCEPTOS("EXNDE").Total = VNDE
            End If

        Catch EXC_ As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & EXC_.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups the taxed amounts by the concept's Reglamento value: 80 goes to PGR1, 86 to PGR2 and
    ''' 79 to PGR3. Other values are ignored, and all three entries are overwritten even when their
    ''' sum is zero.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cPGR1, cPGR2, cPGR3 As Double
        Dim cCON_ As CLS_CONCEPTO
        Try
            cPGR1 = 0
            cPGR2 = 0
            cPGR3 = 0
            For Each cCON_ In mCONCEPTOS
                Select Case cCON_.Reglamento

                    Case 80
                        cPGR1 += cCON_.Gravado

                    Case 86
                        cPGR2 += cCON_.Gravado

                    Case 79
                        cPGR3 += cCON_.Gravado

                End Select
            Next
            mCONCEPTOS("PGR1").Total = cPGR1
            mCONCEPTOS("PGR2").Total = cPGR2
            mCONCEPTOS("PGR3").Total = cPGR3
        Catch EXC_ As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & EXC_.Message)
        End Try
    End Function
#End Region

#Region "2% SOBRE NOMINA"
    ''' <summary>
    ''' Builds three bases in one pass. B2%N is the base for payroll tax, 2%SN is that base times
    ''' _2PorcientoSobreNomina, and BIETU is the base for the IETU list. The rate is applied as a
    ''' plain multiplier, with no division by 100. For example, with keys 1 and 15 listed, totals of
    ''' 1000 and 500 and a rate of 0.02, B2%N is 1500 and 2%SN is 30.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONSTANTE As String
        Dim CON_ As CLS_CONCEPTO
        Try

            ' All three are cleared before the loop because each is built only by adding.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each CON_ In mCONCEPTOS
                ' The key wrapped in commas is searched for in Conceptos2pSn, also wrapped in
                ' commas with its blanks removed, so only a whole key matches: ",1," is not found
                ' in ",15,".
                CONSTANTE = "," & CON_.Clave.Trim & ","
                'Aqui tengo 2 lista una que es b2%N y la otra es Biutu buscar el total de la base iutu
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", CONSTANTE) And CON_.TipoConcepto.Trim = "P" And CON_.Total <> 0 And CON_.Totaliza Then
                    mCONCEPTOS("2%SN").Total += CON_.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += CON_.Total
                End If

                ' This test has no type or Totaliza filter. Any concept whose key is listed in
                ' ConceptosIETU, as a whole key, is added to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", CONSTANTE) Then
                    mCONCEPTOS("BIETU").Total += CON_.Total
                End If


            Next
        Catch EXC_ As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & EXC_.Message)
        End Try
    End Function

#End Region

#Region "REMANENTE"
    ''' <summary>
    ''' REMA is computed only when the operating mode starts with "A". It is the captured amount
    ''' minus what the worker is paid by cash, cheque and card. For example, Cap1 5000 with CHEQ
    ''' 3200 gives 1800, and the result can go negative. In other modes REMA is left unchanged.
    ''' </summary>
    Public Function c_REMA_REMANENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO
        Dim cTRAB As CLS_TRABAJADORc
        Try
            cCONCEPTOS = mCONCEPTOS
            cTRAB = mTRABAJADOR
            cPERIODO = mPERIODO

            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then   'Alta
                ' Zeroing first means a capture of zero or less leaves REMA at 0, not at an
                ' earlier result.
                cCONCEPTOS("REMA").Total = 0
                If cCONCEPTOS("REMA").Cap1 > 0 Then
                    cCONCEPTOS("REMA").Total = cCONCEPTOS("REMA").Cap1 - (cCONCEPTOS("TOTA").Total + cCONCEPTOS("CHEQ").Total + cCONCEPTOS("TARJ").Total)
                End If
            End If
        Catch EXC_ As Exception
            MessageBox.Show("c_REMA_REMANENTE_ : " & EXC_.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured AEAD amount takes precedence. Otherwise a positive remainder is split by share.
    ''' The five support routines use 0.1887, 0.3774, 0.0565, 0.1887 and 0.1887, which add up to 1,
    ''' so together they divide REMA exactly. For example, 1800 gives 339.66 here. If REMA is not
    ''' positive and nothing was captured, AEAD is left untouched.
    ''' </summary>
    Public Function c_AEAD_APOYO_ACT_DEPORTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS, PORC As Double
        Dim cPERIODO As CLS_PERIODO
        Dim cTRAB As CLS_TRABAJADORc
        Try
            cCONCEPTOS = mCONCEPTOS
            cTRAB = mTRABAJADOR
            cPERIODO = mPERIODO
            With cCONCEPTOS
                If .Item("AEAD").Capturado Then
                    .Item("AEAD").Total = .Item("AEAD").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AEAD").Total = .Item("REMA").Total * 0.1887
                    End If
                End If
            End With
        Catch EXC_ As Exception
            MessageBox.Show("c_AEAD_APOYO_ACT_DEPORTIVA_ : " & EXC_.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as AEAD, with the largest share: a REMA of 1800 gives 679.32.
    ''' </summary>
    Public Function c_AEBE_APOYO_BECAS_ESTUDIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS, PORC As Double
        Dim cPERIODO As CLS_PERIODO
        Dim cTRAB As CLS_TRABAJADORc
        Try
            cCONCEPTOS = mCONCEPTOS
            cTRAB = mTRABAJADOR
            cPERIODO = mPERIODO
            With cCONCEPTOS
                If .Item("AEBE").Capturado Then
                    .Item("AEBE").Total = .Item("AEBE").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AEBE").Total = .Item("REMA").Total * 0.3774
                    End If
                End If
            End With
        Catch EXC_ As Exception
            MessageBox.Show("c_AEBE_APOYO_BECAS_ESTUDIO_ : " & EXC_.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, with the smallest share: a REMA of 1800 gives 101.70.
    ''' </summary>
    Public Function c_AEDE_APOYO_DESAYUNO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS, PORC As Double
        Dim cPERIODO As CLS_PERIODO
        Dim cTRAB As CLS_TRABAJADORc
        Try
            cCONCEPTOS = mCONCEPTOS
            cTRAB = mTRABAJADOR
            cPERIODO = mPERIODO
            With cCONCEPTOS
                If .Item("AEDE").Capturado Then
                    .Item("AEDE").Total = .Item("AEDE").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AEDE").Total = .Item("REMA").Total * 0.0565
                    End If
                End If
            End With
        Catch EXC_ As Exception
            MessageBox.Show("c_AEDE_APOYO_DESAYUNO_ : " & EXC_.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern and share as AEAD, so an uncaptured 1800 remainder gives 339.66.
    ''' </summary>
    Public Function c_AERE_APOYO_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS, PORC As Double
        Dim cPERIODO As CLS_PERIODO
        Dim cTRAB As CLS_TRABAJADORc
        Try
            cCONCEPTOS = mCONCEPTOS
            cTRAB = mTRABAJADOR
            cPERIODO = mPERIODO
            With cCONCEPTOS
                If .Item("AERE").Capturado Then
                    .Item("AERE").Total = .Item("AERE").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AERE").Total = .Item("REMA").Total * 0.1887
                    End If
                End If
            End With
        Catch EXC_ As Exception
            MessageBox.Show("c_AERE_APOYO_RETIRO_ : " & EXC_.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern and share as AEAD and AERE, completing the split of REMA when none of the five
    ''' were captured.
    ''' </summary>
    Public Function c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS, PORC As Double
        Dim cPERIODO As CLS_PERIODO
        Dim cTRAB As CLS_TRABAJADORc
        Try
            cCONCEPTOS = mCONCEPTOS
            cTRAB = mTRABAJADOR
            cPERIODO = mPERIODO
            With cCONCEPTOS
                If .Item("AGMD").Capturado Then
                    .Item("AGMD").Total = .Item("AGMD").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AGMD").Total = .Item("REMA").Total * 0.1887
                    End If
                End If
            End With
        Catch EXC_ As Exception
            MessageBox.Show("c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_ : " & EXC_.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into their concepts. It then
    ''' zeroes the main payment entry: CHEQ for card or cheque payment, and TOTA for any other type.
    ''' TARJ is not cleared here even for card payment.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch EXC_ As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & EXC_.Message)
        End Try
    End Function

End Class
