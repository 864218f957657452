Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Microsoft.VisualBasic.FileIO
Imports System.Environment
Imports System.Windows.Forms
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO


#Region "Nominas : Formulas .net "
    ''' <summary>
    ''' Returns nothing; results are written into mCONCEPTOS. Any exception stops where it is,
    ''' shows a message box and leaves totals partly updated, and the same holds for every
    ''' function here.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DEDUCCIONES -  Suma de las deducciones del trabajador.
        Try

            Dim oCONCEPTO As CLS_CONCEPTO
            Dim iTipo As String

            '--- Limpia el concepto
            mCONCEPTOS("DEDU").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                iTipo = oCONCEPTO.TipoConcepto.Trim
                ' Only deductions of type D that total and are nonzero are added.
                If iTipo = "D" And oCONCEPTO.Totaliza And oCONCEPTO.Total <> 0 Then
                    mCONCEPTOS("DEDU").Total += oCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function
    Public Function c_DEDU_R_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DEDUCCIONES -  Suma de las deducciones del trabajador.
        Try

            Dim oCONCEPTO As CLS_CONCEPTO
            Dim iTipo As String

            '--- Limpia el concepto
            mCONCEPTOS("DEDUR").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                iTipo = oCONCEPTO.TipoConcepto.Trim
                If iTipo = "D" And oCONCEPTO.Totaliza And oCONCEPTO.Total <> 0 Then
                    mCONCEPTOS("DEDUR").Total += oCONCEPTO.Total
                End If


            Next

        Catch ex As Exception
            MessageBox.Show("c_DEDU_R_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CHEQUE = Valor para completar el importe del cheque.
        'ESTE CONCEPTO CHEQ NUNCA DEBE LLEVAR ENTEROS CON MAS DE SEIS DIGITOES.ya q el cheq mide 15 posicioens (mediode 2003)

        Try
            With mCONCEPTOS
                Dim iTOTAL As Double
                ' DEDU must already be summed by c_DEDU_DEDUCCIONES_. PERC 10000 minus DEDU
                ' 2500 gives a net of 7500.
                iTOTAL = .Item("PERC").Total - .Item("DEDU").Total


                ' Payment type is matched trimmed and case-insensitively, and card and cheque
                ' share CHEQ. Any other type leaves CHEQ and TOTA unchanged.
                If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = iTOTAL
                    .Item("TOTA").Total = 0
                ElseIf Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = iTOTAL
                    .Item("CHEQ").Total = 0

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal MOD_CALCULO As String)
        'CHEQUE = Valor para completar el importe del cheque.
        'ESTE CONCEPTO CHEQ NUNCA DEBE LLEVAR ENTEROS CON MAS DE SEIS DIGITOES.ya q el cheq mide 15 posicioens (mediode 2003)
        Dim iCLAVE As Integer
        Try
            With mCONCEPTOS
                Dim iTOTAL As Double
                iTOTAL = .Item("PERC").Total - .Item("DEDU").Total

                ' The overdraft record is created only when there are deductions. It receives
                ' the signed net, so it is called for positive nets too. With DEDU at 0, SGIRO
                ' keeps its previous value.
                If .Item("DEDU").Total <> 0 Then
                    iCLAVE = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, iTOTAL, mPERIODO.Clave.Trim) 'sgiro

                    ' SGIRO holds the shortfall as a positive amount, e.g. net -300 gives
                    ' SGIRO 300. The negative net is still written to the payment concept
                    ' below.
                    If iTOTAL < 0 Then
                        Dim imporSG As Double
                        imporSG = iTOTAL * -1
                        .Item("SGIRO").Total = imporSG
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If

                ' All three payment concepts are cleared first, so only the worker's method
                ' holds the net. An unrecognised TipoPago leaves all three at 0.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then '21
                    .Item("TARJ").Total = iTOTAL
                ElseIf Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then '22
                    .Item("CHEQ").Total = iTOTAL
                ElseIf Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = iTOTAL
                End If

                ' Mode "N" only, compared case-sensitively. Concept 65 gets the part of the
                ' net above REMA, e.g. net 7500 and REMA 5000 give 65 = 2500. Otherwise 65
                ' keeps its previous value.
                If MOD_CALCULO = "N" Then
                    If iTOTAL > .Item("REMA").Total Then
                        .Item("65").Total = iTOTAL - .Item("REMA").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_R_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CHEQUE = Valor para completar el importe del cheque.
        'ESTE CONCEPTO CHEQ NUNCA DEBE LLEVAR ENTEROS CON MAS DE SEIS DIGITOES.ya q el cheq mide 15 posicioens (medios de 2003)

        Dim iCVESG As Integer
        Try
            With mCONCEPTOS
                Dim iTOTAL As Double
                iTOTAL = .Item("PERCR").Total - .Item("DEDUR").Total

                If .Item("DEDUR").Total <> 0 Then
                    iCVESG = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, iTOTAL, mPERIODO.Clave.Trim) 'sgiror

                    If iTOTAL < 0 Then
                        Dim imporSG As Double
                        imporSG = iTOTAL * -1
                        .Item("SGIROR").Total = imporSG
                    Else
                        .Item("SGIROR").Total = 0
                    End If

                End If


                ' Card and cheque share CHEQR here, unlike TARJ in
                ' c_CHEQ_NOMINA_ELECTRONICA2_.
                If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQR").Total = iTOTAL
                    .Item("TOTAR").Total = 0
                ElseIf Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTAR").Total = iTOTAL
                    .Item("CHEQR").Total = 0
                End If

                ' Runs on every call, whatever the payment type and even when the net is
                ' negative.
                Call CLS_CALCULO.AfectaRemanenteExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, iTOTAL, "A")

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_R_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'CHEQUE = Valor para completar el importe del cheque.
        'ESTE CONCEPTO CHEQ NUNCA DEBE LLEVAR ENTEROS CON MAS DE SEIS DIGITOES.ya q el cheq mide 15 posicioens (mediode 2003)
        Try

            If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Concept 65 must already be set by c_CHEQ_NOMINA_ELECTRONICA2_. PERC
                    ' 10000 with 51 = 1000, 59 = 500, 65 = 2500 and REDO = 0 gives CHEQ1 6000.
                    ' Cash workers keep their previous CHEQ1.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)

                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'CHEQUE = Valor para completar el importe del cheque.
        'ESTE CONCEPTO CHEQ NUNCA DEBE LLEVAR ENTEROS CON MAS DE SEIS DIGITOES.ya q el cheq mide 15 posicioens (mediode 2003)
        Try

            ' Cash workers only; other payment types keep their previous TOTA.
            If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Exentos de Nomina
        Try

            Dim mEXEN As Double
            Dim oCONCEPTO As CLS_CONCEPTO

            mEXEN = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads (type P And nonzero total) Or key
                ' 49. Concept 49 adds its Exento whatever its type or total.
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Total <> 0 Or oCONCEPTO.Clave.Trim = "49" Then
                    mEXEN = mEXEN + oCONCEPTO.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = mEXEN

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function
    Public Function c_EXEN_R_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Exentos de Nomina
        Try

            Dim mEXENR As Double
            Dim oCONCEPTO As CLS_CONCEPTO

            mEXENR = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' Sums Exento of every concept, with no type or total filter.
                mEXENR = mEXENR + oCONCEPTO.Exento

            Next

            mCONCEPTOS("EXENR").Total = mEXENR

        Catch ex As Exception
            MessageBox.Show("c_EXEN_R_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Cuando se paga nomina en efectivo ocurre que si entra en vigor el reglamento de ISPT se aplica un 5% de deduccion a las exenciones para compensar el impuesto.

        Try

            With mCONCEPTOS
                ' FactorSubcidio is a percentage. A factor of 5 on EXEN 2000 gives EXDED 100
                ' and EXNDE 1900. A factor of 0 leaves both concepts untouched. EXEN must
                ' already be computed.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    'Porcentaje = %subsidio que se aplica

                    Dim subsidioEfec As Double
                    Dim NoDedEfec As Double
                    Dim subsidioEfec_a As Double

                    subsidioEfec_a = gPARAMS02.FactorSubcidio / 100

                    subsidioEfec = .Item("EXEN").Total * subsidioEfec_a
                    NoDedEfec = .Item("EXEN").Total - subsidioEfec

                    .Item("EXDED").Total = subsidioEfec
                    .Item("EXNDE").Total = NoDedEfec

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function
    Public Function c_EXEN_R_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Cuando se paga nomina en efectivo ocurre que si entra en vigor el reglamento de ISPT se aplica un 5% de deduccion a las exenciones para compensar el impuesto.

        Try

            With mCONCEPTOS
                ' Same split as c_EXEN_DEDUCIBLE_, applied to EXENR.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    'Porcentaje = %subsidio que se aplica

                    Dim subsidioEfec As Double
                    Dim NoDedEfec As Double
                    Dim subsidioEfec_a As Double

                    subsidioEfec_a = gPARAMS02.FactorSubcidio / 100

                    subsidioEfec = .Item("EXENR").Total * subsidioEfec_a
                    NoDedEfec = .Item("EXENR").Total - subsidioEfec

                    .Item("EXDEDR").Total = subsidioEfec
                    .Item("EXNDER").Total = NoDedEfec

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_R_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' - la percepcion que se gravara
        Try

            Dim mGrav1 As Double
            Dim mGrav2 As Double
            Dim mGrav3 As Double
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mREGLAMENTO As Integer

            mGrav1 = 0 : mGrav2 = 0 : mGrav3 = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' Rule 80 goes to PGR1, rule 86 to PGR2 and rule 79 to PGR3. Concepts with any
                ' other rule are left out.
                mREGLAMENTO = oCONCEPTO.Reglamento
                Select Case mREGLAMENTO
                    Case 80 : mGrav1 = mGrav1 + oCONCEPTO.Gravado
                    Case 86 : mGrav2 = mGrav2 + oCONCEPTO.Gravado
                    Case 79 : mGrav3 = mGrav3 + oCONCEPTO.Gravado
                End Select
            Next

            mCONCEPTOS("PGR1").Total = mGrav1
            mCONCEPTOS("PGR2").Total = mGrav2
            mCONCEPTOS("PGR3").Total = mGrav3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function
    Public Function c_PGR1_R_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' - la percepcion que se gravara
        Try
            Dim m_grav1 As Double
            Dim m_grav2 As Double
            Dim m_grav3 As Double
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mREGLAMENTO As Integer

            m_grav1 = 0 : m_grav2 = 0 : m_grav3 = 0
            For Each oCONCEPTO In mCONCEPTOS
                mREGLAMENTO = oCONCEPTO.Reglamento
                Select Case mREGLAMENTO
                    Case 80 : m_grav1 = m_grav1 + oCONCEPTO.Gravado
                    Case 86 : m_grav2 = m_grav2 + oCONCEPTO.Gravado
                    Case 79 : m_grav3 = m_grav3 + oCONCEPTO.Gravado
                End Select
            Next

            mCONCEPTOS("PGR1R").Total = m_grav1
            mCONCEPTOS("PGR2R").Total = m_grav2
            mCONCEPTOS("PGR3R").Total = m_grav3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_R_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PGR1 = es la percepcion que se gravara, solo las de tipo F (fijo)
        '--- Calcula el complemento de el grupo 1: percepciones_fijas - (l2 + l3 + rh1 + pac)

        'DOS % SOBRE NOMINA
        Try

            Dim oCONCEPTO As CLS_CONCEPTO
            Dim vCOT As String

            ' Reset first so a rerun does not add onto the previous totals.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                ' The key and the list (spaces removed) are both wrapped in commas, so only
                ' whole keys match, the first and last entries included.
                vCOT = "," & oCONCEPTO.Clave.Trim & ","
                ' InStr returns a position. Any nonzero position combined with True counts as
                ' a match, and 0 fails.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", vCOT) And (oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Total <> 0 And oCONCEPTO.Totaliza) Then
                    ' The rate is applied directly as a multiplier, not divided by 100 like
                    ' FactorSubcidio, so 2% must be held as 0.02: a total of 10000 adds 200.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + (oCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total = mCONCEPTOS("B2%N").Total + oCONCEPTO.Total
                End If

                ' The IETU base adds every listed concept with no type, total or Totaliza
                ' filter, matching whole keys the same way.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", vCOT) Then
                    mCONCEPTOS("BIETU").Total = mCONCEPTOS("BIETU").Total + oCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_R_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PGR1 = es la percepcion que se gravara, solo las de tipo F (fijo)
        '--- Calcula el complemento de el grupo 1: percepciones_fijas - (l2 + l3 + rh1 + pac)

        'DOS % SOBRE NOMINA
        Try

            Dim oCONCEPTO As CLS_CONCEPTO
            Dim vCOT As String

            ' These totals are not reset here and have no Total or Totaliza filter. They add
            ' onto whatever 2%SNR, B2%NR and BIETUR already hold.
            For Each oCONCEPTO In mCONCEPTOS
                vCOT = "," & oCONCEPTO.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", vCOT) And (oCONCEPTO.TipoConcepto.Trim = "P") Then
                    mCONCEPTOS("2%SNR").Total = mCONCEPTOS("2%SNR").Total + (oCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%NR").Total = mCONCEPTOS("B2%NR").Total + oCONCEPTO.Total
                End If

                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", vCOT) Then
                    mCONCEPTOS("BIETUR").Total = mCONCEPTOS("BIETUR").Total + oCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_R_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Public Function c_REMA_REMANENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'REMA = Remanente que se maneja para los pagos en efectivo.
        ': ESTE CONCEPTO SE DEBE PERMITIR LIMPIAR, YA Q VA EN RELACION A LA PAGINACION..

        Try

            With mCONCEPTOS
                ' Runs only when Modo_Operacion starts with "A"; in other modes REMA keeps its
                ' value. Cap1 10000 with TOTA 7500 and CHEQ 0 gives REMA 2500, and a Cap1 of 0
                ' or less leaves REMA at 0.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    .Item("REMA").Total = 0
                    If .Item("REMA").Cap1 > 0 Then
                        .Item("REMA").Total = .Item("REMA").Cap1 - (.Item("TOTA").Total + .Item("CHEQ").Total)
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_REMA_REMANENTE_ : " & ex.Message)
        End Try

    End Function
    Public Function c_AEAD_APOYO_ACT_DEPORTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AEAD = Apoyo para actividades deportivas.

        Try

            With mCONCEPTOS
                '--- Calcula el apoyo para actividades deportivas
                Dim Apoyo As Double = 15000
                ' The limit of 15000 is halved to 7500 when the period category starts with
                ' "S". AEAD is capped at it when Cap3 is above it.
                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" Then
                    Apoyo = Apoyo / 2
                End If


                ' Cap3 is the working balance shared with c_AEBE_APOYO_BECAS_ESTUDIO_. It
                ' starts as REMA minus TOTA and CHEQ, so this function must run before the
                ' scholarship one.
                .Item("REMA").Cap3 = .Item("REMA").Total - (.Item("TOTA").Total + .Item("CHEQ").Total)


                If .Item("AEAD").Capturado Then
                    .Item("AEAD").Total = .Item("AEAD").Cap1
                Else
                    ' Once Cap3 is above the limit, AEAD is capped at the limit. Otherwise
                    ' AEAD takes all of Cap3, e.g. REMA 4000 with TOTA
                    ' and CHEQ at 0 gives Cap3 4000, AEAD 4000, Cap3 0.
                    If .Item("REMA").Cap3 > 0 And .Item("REMA").Cap3 > Apoyo Then
                        .Item("AEAD").Total = Apoyo
                        .Item("REMA").Cap3 = .Item("REMA").Cap3 - .Item("AEAD").Total
                    Else
                        .Item("AEAD").Total = .Item("REMA").Cap3
                        .Item("REMA").Cap3 = .Item("REMA").Cap3 - .Item("AEAD").Total
                    End If
                    ' The clamp comes after Cap3 was reduced, so a negative Cap3 ends at 0 and
                    ' AEAD at 0.
                    If .Item("AEAD").Total < 0 Then
                        .Item("AEAD").Total = 0
                    End If

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_AEAD_APOYO_ACT_DEPORTIVA_ : " & ex.Message)
        End Try

    End Function
    Public Function c_AEAD_R_APOYO_ACT_DEPORTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AEAD = Apoyo para actividades deportivas.

        Try

            With mCONCEPTOS
                '--- Calcula el apoyo para actividades deportivas
                Dim Apoyo As Double = 0

                ' With the limit at 0, any positive REMA gives AEADR 0. Otherwise AEADR copies
                ' REMA, which is zero or negative, and nothing clamps it.
                If .Item("AEADR").Capturado Then
                    .Item("AEADR").Total = .Item("AEADR").Cap1
                Else
                    If .Item("REMA").Total > 0 And .Item("REMA").Total > Apoyo Then
                        .Item("AEADR").Total = Apoyo
                    Else
                        .Item("AEADR").Total = .Item("REMA").Total
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_AEAD_R_APOYO_ACT_DEPORTIVA_ : " & ex.Message)
        End Try

    End Function
    Public Function c_AEBE_APOYO_BECAS_ESTUDIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AEBE = Apoyo para becas de estudio.

        Try

            With mCONCEPTOS

                '--- Calcula el apoyo para becas
                Dim Apoyo As Double = 18750
                ' The limit of 18750 is halved to 9375 when the period category starts with
                ' "S".
                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" Then
                    Apoyo = Apoyo / 2
                End If

                If .Item("AEBE").Capturado Then
                    .Item("AEBE").Total = .Item("AEBE").Cap1
                Else
                    ' Here the support is capped at the limit. Cap3 20000 gives AEBE 18750 and
                    ' leaves Cap3 1250; Cap3 5000 gives AEBE 5000 and Cap3 0.
                    If .Item("REMA").Cap3 > 0 And .Item("REMA").Cap3 > Apoyo Then
                        .Item("AEBE").Total = Apoyo
                    Else
                        .Item("AEBE").Total = .Item("REMA").Cap3
                    End If
                    ' Cap3 is reduced before the negative clamp, so a negative Cap3 ends at 0.
                    ' A captured AEBE leaves Cap3 as it was.
                    .Item("REMA").Cap3 = .Item("REMA").Cap3 - .Item("AEBE").Total

                    If .Item("AEBE").Total < 0 Then
                        .Item("AEBE").Total = 0
                    End If

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_AEBE_APOYO_BECAS_ESTUDIO_ : " & ex.Message)
        End Try

    End Function
#End Region
End Class
