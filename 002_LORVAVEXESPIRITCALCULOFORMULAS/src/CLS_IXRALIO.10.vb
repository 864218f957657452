' Payroll formulas for one worker and one period, each reading and writing the Total of entries in
' a concept collection keyed by code such as PERC, DEDU or SAR. Several methods read totals that
' others write: the net-pay routines use PERC and DEDU from the summing routines,
' c_EXEN_DEDUCIBLE_ splits the EXEN total, and c_SAR_PROVISION_SAR_ reads the DAUS days that
' c_NO_CALCULADO_INCAPACITADO copies from the worker. The shared inputs are the concept
' collection, the global parameters in gPARAMS02 and the dbTIPOSINTEGRACION table. Each method
' catches its own exceptions and shows them in a message box, so any totals written before the
' failure stay as they are.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.COMUN
Imports LORVAVEX.ESPIRIT.CONSOFT
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MensajesCalculo
Imports LORVAVEX.ESPIRIT.ConsoftException


#End Region


Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation premium provision, built from a lookup by worker type and seniority year: PROPV =
    ''' (vacation days / 365) × (DNOM + DPEND totals) × daily wage × (premium percent / 100). For
    ''' example, 12 days, 25 percent, DNOM + DPEND = 15 and a wage of 400 give 12/365 × 15 × 400 ×
    ''' 0.25 ≈ 49.32.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim AntiguedadEnAños As Integer
        Dim mListaConceptos As CLS_COLLECTION_CONCEPTOS
        Try

            mListaConceptos = mCONCEPTOS
            ' Completed years of service plus one. Hired in December with a period ending the
            ' next January gives 0 + 1 = 1, so the first year of service is 1.
            AntiguedadEnAños = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim Importe As Double = 0.0
            Dim Vacaciones As Integer
            Dim Vaciones As Double
            Dim mVACACIONES As DataRow()
            ' Single quotes in the worker type are doubled so the type can sit inside the filter's
            ' string literal. Only the first matching row is used.
            mVACACIONES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" & AntiguedadEnAños & "'")
            If mVACACIONES.Length > 0 Then
                ' The day count lands in an Integer, so any fractional value in dias_vacaciones is
                ' rounded to a whole day.
                Vacaciones = mVACACIONES(0).Item("dias_vacaciones")
                Vaciones = mVACACIONES(0).Item("porcentaje_prima")
                ' The / operator divides as floating point, so 12 / 365 stays about 0.0329 rather
                ' than truncating to 0.
                Importe = (Vacaciones / 365) * (mListaConceptos("DNOM").Total + mListaConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (Vaciones / 100)
            End If

            ' Written even when no row matched, so PROPV then becomes 0 instead of keeping an
            ' earlier value.
            mListaConceptos("PROPV").Total = Importe

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision as 2 percent of the integrated wage times the days worked, where days worked
    ''' are the period days minus the DAUS absence days. For example, a wage of 500 over 15 days
    ''' with 2 absences gives 500 × 13 × 0.02 = 130.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mListaConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            mListaConceptos = mCONCEPTOS

            Dim Dias_Ausentismo As Integer
            ' DAUS is filled from the worker's absence days by c_NO_CALCULADO_INCAPACITADO.
            ' Storing it in an Integer rounds a fractional total.
            Dias_Ausentismo = mListaConceptos("DAUS").Total
            Dim Importe As Double
            Importe = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - Dias_Ausentismo)) * 0.02
            ' Absences greater than the period days would make the amount negative, so it is
            ' clamped to 0.
            Importe = IIf(Importe <= 0, 0, Importe)

            mListaConceptos("SAR").Total = Importe
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets a fixed 210 only for an active worker of type "SAB" in company "003" and branch "043";
    ''' for every other worker nothing is written.
    ''' </summary>
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mListaConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            mListaConceptos = mCONCEPTOS
            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                            mListaConceptos("SAR").Total = 210
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds two sums over the whole collection. PERC gets every perception (type "P") flagged
    ''' Totaliza, and NOGR gets every perception of class "AJUSTE", so one concept can count in
    ''' both. Both are zeroed first so that repeated runs do not pile up.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConcepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mConcepto In mCONCEPTOS
                If (mConcepto.TipoConcepto.Trim = "P" And mConcepto.Totaliza) Then
                    mCONCEPTOS("PERC").Total += mConcepto.Total
                End If
                If (mConcepto.TipoConcepto.Trim = "P" And mConcepto.ClaseCon.Trim = "AJUSTE") Then
                    mCONCEPTOS("NOGR").Total += mConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for deductions: DEDU is reset, then receives the Total of every type "D"
    ''' concept flagged Totaliza.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConcepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each mConcepto In mCONCEPTOS
                If (mConcepto.TipoConcepto.Trim = "D" And mConcepto.Totaliza) Then
                    mCONCEPTOS("DEDU").Total += mConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts net pay (PERC − DEDU) into exactly one of TARJ, CHEQ or TOTA, chosen by the trimmed,
    ''' upper-cased payment type. The other two end at 0, and an unrecognised type leaves all three
    ''' at 0. For example, PERC 5000, DEDU 1200 and type "cheque" give CHEQ 3800.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mListaConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mNomime As Double
        Try
            mListaConceptos = mCONCEPTOS
            ' PERC and DEDU must already hold this run's sums, so c_PERC_PERCEPCIONES_ and
            ' c_DEDU_DEDUCCIONES_ have to run before this.
            mNomime = mListaConceptos("PERC").Total - mListaConceptos("DEDU").Total

            mListaConceptos("CHEQ").Total = 0
            mListaConceptos("TOTA").Total = 0
            mListaConceptos("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mListaConceptos("TARJ").Total = mNomime
            Else
                If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    mListaConceptos("CHEQ").Total = mNomime
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        mListaConceptos("TOTA").Total = mNomime
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling. When DEDU is non-zero,
    ''' the overdraft is recorded through CLS_CONCEPTO.CreaSobreGiro, and SGIRO receives any
    ''' shortfall as a positive amount. For example, PERC 1000 and DEDU 1300 give a net of −300,
    ''' SGIRO 300, and −300 in the chosen payment concept.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mListaConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mNomime As Double
        Dim mValorSobregiro As Double
        Dim mFol As Integer
        Try
            With mTRABAJADOR
                With mPERIODO
                    mListaConceptos = mCONCEPTOS
                    mNomime = mListaConceptos("PERC").Total - mListaConceptos("DEDU").Total

                    ' When DEDU is 0, CreaSobreGiro is not called and SGIRO keeps whatever total
                    ' it already had.
                    If mListaConceptos("DEDU").Total <> 0 Then
                        ' In the nested With blocks the leading dot binds to mPERIODO, so
                        ' .SecuenciaActual and .Clave are period members; the worker key is
                        ' therefore written out in full.
                        mFol = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, mNomime, .Clave.Trim)
                        If mNomime < 0 Then
                            mValorSobregiro = mNomime * -1
                            mListaConceptos("SGIRO").Total = mValorSobregiro
                        Else
                            mListaConceptos("SGIRO").Total = 0
                        End If
                    End If

                    mListaConceptos("CHEQ").Total = 0
                    mListaConceptos("TOTA").Total = 0
                    mListaConceptos("TARJ").Total = 0

                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                        mListaConceptos("TARJ").Total = mNomime
                    Else
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mListaConceptos("CHEQ").Total = mNomime
                        Else
                            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                                mListaConceptos("TOTA").Total = mNomime
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for card or cheque payment: CHEQ1 = PERC minus the sum of concepts 51, 59, 65 and REDO.
    ''' For example, 8000 − (500 + 200 + 0 + 300) = 7000. For any other payment type CHEQ1 is left
    ''' unchanged.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mListaConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mListaConceptos = mCONCEPTOS
                mListaConceptos("CHEQ1").Total = mListaConceptos("PERC").Total - (mListaConceptos("51").Total + mListaConceptos("59").Total + mListaConceptos("65").Total + mListaConceptos("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for cash payment, TOTA becomes PERC − DEDU; for other types TOTA is not touched.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mListaConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mListaConceptos = mCONCEPTOS
                mListaConceptos("TOTA").Total = mListaConceptos("PERC").Total - mListaConceptos("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' EXEN is the sum of Exento over perceptions with a non-zero total, plus concept "49" whatever
    ''' its type or total. The sum is kept locally and written only at the end, so an exception
    ''' inside the loop leaves EXEN unchanged.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConcepto As CLS_CONCEPTO
        Dim mExentos As Double
        Try
            mExentos = 0
            For Each mConcepto In mCONCEPTOS
                If (mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0) Or mConcepto.Clave.Trim = "49" Then
                    mExentos = mExentos + mConcepto.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = mExentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage: EXDED gets EXEN × factor / 100 and EXNDE gets
    ''' the rest. For example, EXEN 1000 with a factor of 40 gives 400 and 600. A factor of 0 leaves
    ''' both totals untouched. EXEN must already be set by c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mListaConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mNGRAVADA As Double
        Dim mEXDED As Double
        Dim mPorcentajeSubsidio As Double
        Try
            mListaConceptos = mCONCEPTOS

            If gPARAMS02.FactorSubcidio <> 0 Then
                mPorcentajeSubsidio = gPARAMS02.FactorSubcidio / 100

                mEXDED = mListaConceptos("EXEN").Total * mPorcentajeSubsidio
                mNGRAVADA = mListaConceptos("EXEN").Total - mEXDED

                mListaConceptos("EXDED").Total = mEXDED
                mListaConceptos("EXNDE").Total = mNGRAVADA
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the three taxable totals from scratch by adding each concept's Gravado according
    ''' to Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and any other value is ignored.
    ''' Unlike fnREGLAMENTO_IMPUESTOS, it overwrites the totals rather than adding to them.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mGravado1 As Double
        Dim mGravado2 As Double
        Dim mGravado3 As Double
        Dim mConcepto As CLS_CONCEPTO
        Try
            mGravado1 = 0
            mGravado2 = 0
            mGravado3 = 0

            For Each mConcepto In mCONCEPTOS
                With mConcepto
                    Select Case .Reglamento
                        Case 80
                            mGravado1 += .Gravado
                        Case 86
                            mGravado2 += .Gravado
                        Case 79
                            mGravado3 += .Gravado
                    End Select
                End With
            Next


            mCONCEPTOS("PGR1").Total = mGravado1
            mCONCEPTOS("PGR2").Total = mGravado2
            mCONCEPTOS("PGR3").Total = mGravado3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the B2%N base and 2%SN from the perceptions named in Conceptos2pSn, and BIETU from
    ''' the concepts named in ConceptosIETU. All three are zeroed first. For example, with the list
    ''' "01, 05", concept 05 with total 1000 and a rate of 0.02, B2%N becomes 1000 and 2%SN becomes
    ''' 20.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConcepto As CLS_CONCEPTO
        Dim Clave As String
        Try

            '-------------------------------------------------
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            '-------------------------------------------------
            For Each mConcepto In mCONCEPTOS
                With mConcepto
                    ' The key gets a trailing comma and the list, its blanks dropped, is wrapped
                    ' in commas, so only a whole entry matches: "5," matches neither "50," nor
                    ' "05,".
                    Clave = .Clave.Trim & ","

                    ' InStr returns a position, or 0 when the key is absent. And here works
                    ' bitwise on that integer and the Booleans (True is −1), so the result is
                    ' non-zero only when the key is found and all three other conditions hold; 5
                    ' And −1 is 5, while 5 And 0 is 0.
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & Clave) And (.TipoConcepto.Trim = "P") And (.Total <> 0) And (.Totaliza)) Then
                        mCONCEPTOS("2%SN").Total += .Total * gPARAMS02._2PorcientoSobreNomina
                        mCONCEPTOS("B2%N").Total += .Total
                    End If

                    ' The list is wrapped in commas and the key is matched between commas, so
                    ' only whole entries of ConceptosIETU count.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Clave) Then
                        ' BIETU adds every listed concept, deductions included, with no check of
                        ' type, Totaliza or a zero total.
                        mCONCEPTOS("BIETU").Total += .Total
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS. It
    ''' then zeroes CHEQ for card or cheque payment, and TOTA for every other payment type,
    ''' including a blank one.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when 01A has a captured amount. 01A becomes Cap1 converted at
    ''' gPARAMS02.TipoCambio, or Cap3 as it stands, and half of it is the base for 61. Concept 50 is
    ''' then 61 minus CHEQ. For example, Cap1 100 at rate 20 gives 01A 2000 and a base of 1000; with
    ''' 65A at 150, 61 is 850, and with CHEQ at 300, 50 is 550.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim mNumeroDiasDelMes As Integer
                    Dim mTotal01A As Double
                    Dim mValor50 As Double

                    mNumeroDiasDelMes = Date.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))

                    mValor50 = mConcepto("50").Total

                    If mConcepto("01A").Cap1 <> 0 Or mConcepto("01A").Cap2 <> 0 Or mConcepto("01A").Cap3 <> 0 Then

                        ' With only Cap2 set, neither branch runs: 01A keeps its total and the
                        ' half stays 0, so a derived 61 would be −65A.
                        If mConcepto("01A").Cap1 <> 0 Then
                            mConcepto("01A").Total = mConcepto("01A").Cap1 * gPARAMS02.TipoCambio
                            mTotal01A = mConcepto("01A").Total / 2
                        ElseIf mConcepto("01A").Cap3 <> 0 Then
                            mConcepto("01A").Total = mConcepto("01A").Cap3
                            mTotal01A = mConcepto("01A").Total / 2
                        End If


                        If mConcepto("61").Cap1 <> 0 Then
                            mConcepto("61").Total = mConcepto("61").Cap1
                        ElseIf mConcepto("61").Cap2 <> 0 Then
                            mConcepto("61").Total = mConcepto("61").Cap2
                        ElseIf mConcepto("61").Cap3 <> 0 Then
                            mConcepto("61").Total = mConcepto("61").Cap3
                        Else
                            mConcepto("61").Total = (mTotal01A - mConcepto("65A").Total)
                            ' Storing the derived value in Cap1 and setting Capturado makes later
                            ' runs take the Cap1 branch, which reuses this amount instead of
                            ' recomputing it.
                            mConcepto("61").Cap1 = mConcepto("61").Total
                            mConcepto("61").Capturado = True
                            mConcepto("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' Cap1 for concept 50 holds the amount before CHEQ, so each run subtracts
                        ' the current CHEQ from that stored value rather than from an
                        ' already-reduced total.
                        If mConcepto("50").Cap1 <> 0 Then
                            ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ from
                            ' it into Total.
                            mConcepto("50").Total = mConcepto("50").Cap1 - mConcepto("CHEQ").Total
                            mConcepto("50").Capturado = True
                            mConcepto("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf mConcepto("50").Cap2 <> 0 Then
                            mConcepto("50").Total = mConcepto("50").Cap2
                        ElseIf mConcepto("50").Cap3 <> 0 Then
                            mConcepto("50").Total = mConcepto("50").Cap3
                        Else
                            ' Concept 50 starts from 61's total, and that starting amount is
                            ' stored in Cap1 so later runs take the branch above.
                            mConcepto("50").Cap1 = mConcepto("61").Total
                            mConcepto("50").Total = mConcepto("50").Cap1 - mConcepto("CHEQ").Total
                            mConcepto("50").Capturado = True
                            mConcepto("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For each perception whose Total is still 0 and that was captured, it takes the first
    ''' non-zero of Cap1, Cap2 and Cap3. For every perception that was at 0 it then resets Exento to
    ''' 0, and sets Gravado to the Total when ClaseCon is "NORMAL", else 0. Perceptions with a
    ''' non-zero total are skipped entirely, so computed amounts are never overwritten here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' The type is upper-cased before the comparison, so a lower-case "p" also counts
                ' as a perception here.
                If mConcepto.TipoConcepto.Trim.ToUpper = "P" And mConcepto.Total = 0 Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If

                    mConcepto.Exento = 0
                    ' ClaseCon is compared without trimming, so a value padded with blanks gives
                    ' Gravado 0.
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon = "NORMAL", mConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Adds one concept's taxable part (Total − Exento) to PGR1, PGR2 or PGR3 according to
    ''' Reglamento 80, 86 or 79. For example, Total 1000 and Exento 300 under 86 add 700 to PGR2.
    ''' Because it adds to the existing totals, calling it twice for the same concept counts that
    ''' concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTO

                Select Case .Reglamento
                    Case 80
                        mCONCEPTOS("PGR1").Total += .Total - .Exento
                    Case 86
                        mCONCEPTOS("PGR2").Total += .Total - .Exento
                    Case 79
                        mCONCEPTOS("PGR3").Total += .Total - .Exento
                End Select
            End With

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub

End Class
