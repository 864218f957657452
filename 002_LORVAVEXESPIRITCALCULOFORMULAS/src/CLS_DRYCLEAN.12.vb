' Payroll concept formulas for one worker and one period. Each c_ routine reads totals already
' stored in the shared concept collection under text keys such as PERC, DEDU or DAUS, derives an
' amount, and writes it back into another concept's Total. The collection is therefore both input
' and output, and call order matters: PERC and DEDU must be summed before the net-pay routines,
' EXEN before its split, and DAUS before SAR. Rates and key lists come from gPARAMS02 and
' dbTIPOSINTEGRACION. The routines catch their own exceptions and show a message box, so a failure
' stops that routine midway and leaves totals partly written.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa
Imports System.Math
Imports System.Windows.Forms
Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation-premium provision: looks up vacation days and premium percentage for the worker's
    ''' type and years of service, then prorates them over DNOM plus DPEND days. With 6 days,
    ''' DNOM+DPEND of 15, a daily wage of 200 and 25 percent: 6/365 × 15 × 200 = 49.32, times 0.25
    ''' gives 12.33 in PROPV.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONs As CLS_COLLECTION_CONCEPTOS

        Dim mANOS As Integer

        Dim mDiasVacaciones As Integer
        Dim mPrimaVacacional As Double
        Dim mPROV As Double

        Dim xFilas() As DataRow

        Try

            mCONs = mCONCEPTOS


            ' Completed years of service up to the period end, plus 1, so a December hire with a
            ' period ending the next January gives 1.
            mANOS = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            ' The years value is compared as quoted text, and only the first matching row is used.
            xFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' " & _
                                                "AND antiguedad = '" & mANOS & "'")

            If xFilas.Length > 0 Then

                mDiasVacaciones = xFilas(0)("dias_vacaciones")
                mPrimaVacacional = xFilas(0)("porcentaje_prima")

                mPROV = ((mDiasVacaciones / 365) * (mCONs("DNOM").Total + mCONs("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (mPrimaVacacional / 100)

            End If

            ' Written outside the If, so a worker with no matching table row gets a PROPV of 0.
            mCONs("PROPV").Total = mPROV

        Catch EX As Exception

            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' SAR is 2 percent of the integrated wage over days worked: SueldoIntegrado 300, a 15-day
    ''' period and DAUS 2 give 300 × 13 × 0.02 = 78. DAUS must already be filled, for example by
    ''' c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_( _
       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONs As CLS_COLLECTION_CONCEPTOS

        Dim mAUSTENTISMO As Integer
        Dim mSAR As Double
        Dim mFAltas As Double

        Dim xFilas() As DataRow

        Try

            mCONs = mCONCEPTOS


            ' Assigning the Double total to an Integer rounds fractional absence days to a whole
            ' number before the subtraction.
            mAUSTENTISMO = mCONs("DAUS").Total
            mSAR = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mAUSTENTISMO) * 0.02)

            mCONs("SAR").Total = mSAR

        Catch EX As Exception

            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & EX.Message)

        End Try

    End Function


    Public Function c_PERC_PERCEPCIONES_( _
       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_CONCEPTO


        Try

            ' Reset first so that running the formula again does not add onto the previous sum.
            mCONCEPTOS("PERC").Total = 0

            For Each mCON In mCONCEPTOS

                If mCON.TipoConcepto.Trim = "P" And mCON.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mCON.Total
                End If

            Next

        Catch EX As Exception

            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same summation as PERC for type D into DEDU; the test is case-sensitive, so a lowercase d is
    ''' not counted, unlike in fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_CONCEPTO


        Try

            mCONCEPTOS("DEDU").Total = 0

            For Each mCON In mCONCEPTOS

                If mCON.TipoConcepto.Trim = "D" And mCON.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCON.Total
                End If

            Next

        Catch EX As Exception

            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & EX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Net is PERC minus DEDU, so both must be summed first. Card and cheque put the net in CHEQ
    ''' and zero TOTA; cash does the reverse; any other payment type leaves both untouched. PERC
    ''' 5000 and DEDU 1200 route 3800.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'EL TRABAJADO PUEDE PAGAR CON DISTINTO METODO DE PAGO LA UNICA CONDICION ES QUE POR CADA FORMA DE PAGO SE DEBE PROCESAR CADA NOMINA 

        Dim mCons As CLS_COLLECTION_CONCEPTOS
        Dim mNeto As Double

        Try

            mCons = mCONCEPTOS

            mNeto = mCons("PERC").Total - mCons("DEDU").Total

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCons("CHEQ").Total = mNeto
                mCons("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCons("TOTA").Total = mNeto
                mCons("CHEQ").Total = 0
            End If

        Catch EX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & EX.Message)
        End Try

    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'EL TRABAJADO PUEDE PAGAR CON DISTINTO METODO DE PAGO LA UNICA CONDICION ES QUE POR CADA FORMA DE PAGO SE DEBE PROCESAR CADA NOMINA 

        Dim mCons As CLS_COLLECTION_CONCEPTOS
        Dim mNeto As Double
        Dim xIDSDG As Integer

        Try

            mCons = mCONCEPTOS

            mNeto = mCons("PERC").Total - mCons("DEDU").Total

            ' With nonzero deductions, a negative net becomes a positive SGIRO: PERC 1000 and DEDU
            ' 1300 give -300 and SGIRO 300, while CHEQ or TOTA still receives -300. With DEDU at
            ' zero SGIRO keeps its earlier value.
            If mCons("DEDU").Total <> 0 Then
                xIDSDG = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mNeto, mPERIODO.Clave.Trim)
                If mNeto < 0 Then
                    Dim mNetoSoGiro As Double = mNeto * -1
                    mCons("SGIRO").Total = mNetoSoGiro
                Else
                    mCons("SGIRO").Total = 0
                End If
            End If

            'YA NO SE CREARAN SALDOS YA QUE SE APLICARAN SOBRE GIROS

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCons("CHEQ").Total = mNeto
                mCons("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCons("TOTA").Total = mNeto
                mCons("CHEQ").Total = 0
            End If

        Catch EX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Card or cheque only: CHEQ1 is PERC minus concepts 51, 59, 65 and REDO; cash workers keep
    ''' CHEQ1 unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCons As CLS_COLLECTION_CONCEPTOS


        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCons = mCONCEPTOS
                mCons("CHEQ1").Total = mCons("PERC").Total - (mCons("51").Total + mCons("59").Total + mCons("65").Total + mCons("REDO").Total)
            End If

        Catch EX As Exception
            MessageBox.Show("c_CHEQ1_ : " & EX.Message)
        End Try

    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_( _
      ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCons As CLS_COLLECTION_CONCEPTOS


        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCons = mCONCEPTOS
                ' Cash-only counterpart of the net; for other payment types TOTA is not touched.
                mCons("TOTA").Total = mCons("PERC").Total - mCons("DEDU").Total
            End If

        Catch EX As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the Exento of every concept, of any type and regardless of Totaliza, rebuilding EXEN
    ''' from zero on each call.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mExento As Double
        Dim cCONCEPTO As CLS_CONCEPTO

        Try
            mExento = 0
            For Each cCONCEPTO In mCONCEPTOS
                mExento += cCONCEPTO.Exento
            Next
            mCONCEPTOS("EXEN").Total = mExento
        Catch EX As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & EX.Message)
        End Try

    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCons As CLS_COLLECTION_CONCEPTOS

        Try
            mCons = mCONCEPTOS
            Dim mFactorDeducibleEE As Double
            Dim mDeducible As Double
            Dim mNoDeducble As Double

            ' FactorSubcidio is a percentage: 30 with EXEN 1000 gives EXDED 300 and EXNDE 700. A
            ' factor of zero leaves both as they were. EXEN must already be summed.
            If gPARAMS02.FactorSubcidio <> 0 Then
                mFactorDeducibleEE = gPARAMS02.FactorSubcidio / 100
                mDeducible = mCons("EXEN").Total * mFactorDeducibleEE
                mNoDeducble = mCons("EXEN").Total - mDeducible
                mCons("EXDED").Total = mDeducible
                mCons("EXNDE").Total = mNoDeducble
            End If
        Catch EX As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & EX.Message)
        End Try

    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'VA A TENER 3 CONCEPTOS PERC GRAVABLE ISPT ISSSTE IMSS
        Dim mGravado1 As Double
        Dim mGravado2 As Double
        Dim mGravado3 As Double
        Dim cCONCEPTO As CLS_CONCEPTO

        Try
            mGravado1 = 0
            mGravado2 = 0
            mGravado3 = 0
            ' Gravado amounts are grouped by Reglamento code, 80, 86 and 79; other codes are
            ' ignored, and the three totals are overwritten rather than added to.
            For Each cCONCEPTO In mCONCEPTOS
                Select Case cCONCEPTO.Reglamento
                    Case 80
                        mGravado1 += cCONCEPTO.Gravado
                    Case 86
                        mGravado2 += cCONCEPTO.Gravado
                    Case 79
                        mGravado3 += cCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = mGravado1
            mCONCEPTOS("PGR2").Total = mGravado2
            mCONCEPTOS("PGR3").Total = mGravado3
        Catch EX As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & EX.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTO As CLS_CONCEPTO
        Dim xCLAVE As String
        Try
            ' All three are zeroed first, so each call rebuilds them from the listed concepts.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each cCONCEPTO In mCONCEPTOS
                ' The surrounding commas make "1" match only the list entry "1," and not "10," or "11,".
                xCLAVE = "," & cCONCEPTO.Clave.Trim & ","
                ' Spaces are stripped from the list. InStr's position is combined by And with
                ' Booleans, where True is -1, so a nonzero position stays nonzero and any false
                ' test gives zero; all parts are evaluated. A qualifying total of 1000 with a rate
                ' of 0.02 adds 20 to 2%SN and 1000 to B2%N.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", xCLAVE) And (cCONCEPTO.TipoConcepto.Trim = "P") And (cCONCEPTO.Total <> 0) And (cCONCEPTO.Totaliza = True) Then
                    mCONCEPTOS("2%SN").Total += cCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += cCONCEPTO.Total
                End If
                'INSERTA EL IETU AQUI PARA QUE PUEDA SANCIONARSE ANTES DE CALCULAR
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & cCONCEPTO.Clave.Trim & ",") Then
                    ' No type or Totaliza filter here: any listed concept adds its total to BIETU.
                    mCONCEPTOS("BIETU").Total += cCONCEPTO.Total
                End If
            Next

        Catch EX As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & EX.Message)
        End Try

    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO( _
             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and cheque zero CHEQ; every other payment type, cash or not, zeroes TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch EX As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & EX.Message)
        End Try

    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_( _
              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCons As CLS_COLLECTION_CONCEPTOS
        Dim mDiasMes As Integer
        Dim mSueldoTotalMes As Double

        Dim mPagoExtranjero As Double
        Dim mTotaSueldoConcepto50 As Double


        Try

            mCons = mCONCEPTOS
            mDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mTotaSueldoConcepto50 = mCons("50").Total
            ' The block runs only when 01A has a capture. Half of 01A is the month salary; 61
            ' takes its first nonzero capture, else that half minus 65A; 50 then takes 61 less
            ' CHEQ, so CHEQ must already hold its value.
            If mCons("01A").Cap1 <> 0 Or mCons("01A").Cap2 <> 0 Or mCons("01A").Cap3 <> 0 Then


                'PARA DETERMINAR EL SUELDOT OTAL DEL MES
                If (mCons("01A").Cap1 <> 0) Then
                    ' Cap1 1000 at a rate of 17.5 gives 01A 17500 and a month salary of 8750. If
                    ' only Cap2 is set, neither branch runs and the month salary stays 0.
                    mCons("01A").Total = mCons("01A").Cap1 * gPARAMS02.TipoCambio
                    mSueldoTotalMes = (mCons("01A").Total) / 2
                ElseIf mCons("01A").Cap3 <> 0 Then
                    mCons("01A").Total = mCons("01A").Cap3
                    mSueldoTotalMes = (mCons("01A").Total) / 2
                End If


                'PARA SABER CUANTO ES EN EFECTIVO DE AQUI SE OBTINE EL PAGO EN EFECTIVO

                If mCons("61").Cap1 <> 0 Then
                    mCons("61").Total = mCons("61").Cap1
                ElseIf mCons("61").Cap2 <> 0 Then
                    mCons("61").Total = mCons("61").Cap2
                ElseIf mCons("61").Cap3 <> 0 Then
                    mCons("61").Total = mCons("61").Cap3
                Else
                    ' The computed value is stored back as a Cap1 capture and recorded as an
                    ' incident, so later calls reuse it. Example: 8750 minus 65A of 750 gives
                    ' 8000.
                    mCons("61").Total = mSueldoTotalMes - mCons("65A").Total
                    mCons("61").Cap1 = mCons("61").Total
                    mCons("61").Capturado = True
                    mCons("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                'PARA OBTENER EL SUELDO EN MONEDA EXTRANJERA

                If mCons("50").Cap1 <> 0 Then
                    ' Cap1 is kept as captured and CHEQ is subtracted only from the total, so
                    ' further calls for the same period give the same result.
                    mCons("50").Total = mCons("50").Cap1 - mCons("CHEQ").Total
                    mCons("50").Capturado = True
                    mCons("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf mCons("50").Cap2 <> 0 Then
                    mCons("50").Total = mCons("50").Cap2
                ElseIf mCons("50").Cap3 <> 0 Then
                    mCons("50").Total = mCons("50").Cap3
                Else
                    ' Seeds 50 from 61: with 61 at 8000 and CHEQ at 3000, 50 becomes 5000. Only
                    ' the Cap1 paths subtract CHEQ; Cap2 and Cap3 are used as given.
                    mCons("50").Cap1 = mCons("61").Total
                    mCons("50").Total = mCons("50").Cap1 - mCons("CHEQ").Total
                    mCons("50").Capturado = True
                    mCons("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If


            End If

        Catch EX As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & EX.Message)
        End Try

    End Function

    Public Function c_IETU( _
              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cCONCEPTO As CLS_CONCEPTO
        Try
            For Each cCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, cCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("c_IETU() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds one concept's taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 by code 80, 86 or
    ''' 79: Total 1200 with Exento 200 under 86 adds 1000 to PGR2. It only accumulates, so the three
    ''' totals must be zeroed beforehand.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch EX As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & EX.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Settles deductions, matching type D case-insensitively. A captured one takes the first
    ''' nonzero of Cap1, Cap2, Cap3, or 0. An uncaptured one is recomputed from the balances only
    ''' when AplicaSaldos is true and the concept handles balances; otherwise its Total is kept.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal AplicaSaldos As Boolean, ByVal Operacion As String)


        Dim mCON As CLS_CONCEPTO
        Try
            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCON.Capturado Then
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else : mCON.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If mCON.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCON, mSALDOS, Operacion)
                        End If
                    End If
                    ' Clearing these for every deduction keeps deductions out of EXEN and the PGR
                    ' totals when those are built afterwards.
                    mCON.Exento = 0 : mCON.Gravado = 0
                End If

            Next


        Catch EX As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & EX.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire day and month, at midnight, ignoring the
    ''' hire year. A 29 February hire falls on 28 February in non-leap years.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim xDia, xMes, xYear As Integer
        Dim mUltimoAnvi As Date
        Dim mFecha As String
        Dim xFechaDiff As Integer

        xMes = FechaIngreso.Month
        xDia = FechaIngreso.Day

        If (xMes = 2 And xDia = 29) AndAlso Not (Date.IsLeapYear(Date.Now.Year)) Then

            ' The text is in day/month/year order and is parsed with that exact format.
            mFecha = xDia - 1 & "/" & xMes & "/" & Date.Now.Year.ToString

        Else

            mFecha = xDia & "/" & xMes & "/" & Date.Now.Year.ToString

        End If

        mUltimoAnvi = DateTime.ParseExact(mFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        xFechaDiff = DateDiff(DateInterval.Day, mUltimoAnvi, Date.Now)
        ' When this year's anniversary is still ahead the difference is negative, so the previous
        ' year's date is built instead.
        If xFechaDiff > 0 Then

            Return mUltimoAnvi

        Else

            If (xMes = 2 And xDia = 29) AndAlso Not (Date.IsLeapYear(Date.Now.Year - 1)) Then

                mFecha = xDia - 1 & "/" & xMes & "/" & (Date.Now.Year - 1)

            Else

                mFecha = xDia & "/" & xMes & "/" & (Date.Now.Year - 1)

            End If

        End If

        Return DateTime.ParseExact(mFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
