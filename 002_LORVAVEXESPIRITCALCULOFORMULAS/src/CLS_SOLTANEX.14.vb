' Payroll formula routines that work on one worker and one period, reading and writing the Total
' of named concepts in a shared concept collection, so results pass from one routine to the next
' only through that collection. Order matters: PERC and DEDU must be summed before the net-pay
' routines split PERC minus DEDU across TARJ, CHEQ or TOTA, and EXEN must exist before it is split
' into deductible parts. Vacation provisions look up days and premium percentage in
' dbTIPOSINTEGRACION by worker type and seniority. The protected helpers fill earnings and
' deductions from captured values or balances and route taxable amounts into PGR1 to PGR3. Every
' routine catches its own exceptions and shows them in a message box instead of passing them on,
' so a failure can leave totals partly updated.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

#Region " PROPIEDADES "

#End Region

#Region " METODOS PUBLICOS "
    ''' <summary>
    ''' Vacation provision: the yearly vacation days are prorated over 365 and applied to the
    ''' period's paid days (DNOM + DPEND + SEPD) times the daily wage. Example: 12 days, 15 paid
    ''' days and a daily wage of 300 give 12/365 × 15 × 300 ≈ 147.95.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCollection As CLS_COLLECTION_CONCEPTOS
        Dim mCol_Tipos_Int() As DataRow
        Dim mDIAS As Integer
        Dim PROVISION As Double
        Try

            mCollection = mCONCEPTOS

            ' Seniority is the completed years at the period end, plus one.
            Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The filter matches the trimmed worker type and the seniority as a quoted value, and
            ' only the first matching row is used.
            mCol_Tipos_Int = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            ' With no matching row, PROVISION keeps its default of 0, and PVAC is still
            ' overwritten with 0 below.
            If mCol_Tipos_Int.Length > 0 Then
                mDIAS = mCol_Tipos_Int(0).Item("dias_vacaciones")
                PROVISION = (mDIAS / 365) * (mCollection.Item("DNOM").Total + mCollection.Item("DPEND").Total + mCollection.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCollection.Item("PVAC").Total = PROVISION
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision: the same proration as PVAC, multiplied by the row's
    ''' porcentaje_prima over 100. With the PVAC example and a 25 percent premium, the result is
    ''' 147.95 × 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCollection As CLS_COLLECTION_CONCEPTOS
        Dim mCol_Tipos_Int() As DataRow
        Dim mDIAS As Integer
        Dim PROVISION As Double
        Try
            'PROPV = ((DVAC / 365) * (DNOM + DPEND + SEPD) * ITR) * (PORC.PRIMA ( 25 ) / 100) 
            mCollection = mCONCEPTOS

            Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mCol_Tipos_Int = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mCol_Tipos_Int.Length > 0 Then
                mDIAS = mCol_Tipos_Int(0).Item("dias_vacaciones")
                ' The premium percentage comes from the same integration row as the days, so both
                ' depend on the same worker type and seniority match.
                Dim PORC_PRIMA As Double = mCol_Tipos_Int(0).Item("porcentaje_prima")
                PROVISION = (mDIAS / 365) * (mCollection.Item("DNOM").Total + mCollection.Item("DPEND").Total + mCollection.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario * ((PORC_PRIMA) / 100)

            End If
            mCollection.Item("PROPV").Total = PROVISION
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision is 2 percent of the integrated wage over the paid day concepts minus absences.
    ''' Example: integrated wage 400, day concepts summing to 15 and DAUS of 2 give 400 × 13 × 0.02
    ''' = 104.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCollection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PROVISION As Double

            ' DAUS is stored in an Integer, so a fractional absence total is rounded to a whole
            ' number before it is subtracted.
            Dim NOMINA As Integer = mCollection.Item("DAUS").Total
            Dim DIAS As Double = mCollection.Item("DNOM").Total + mCollection.Item("SEPD").Total + mCollection.Item("DVAC").Total + mCollection.Item("DPEND").Total + mCollection.Item("DIASC").Total + mCollection.Item("DIASZ").Total
            PROVISION = mTRABAJADOR.SueldoIntegrado * (DIAS - NOMINA) * 0.02
            mCollection.Item("SAR").Total = PROVISION
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes PERC and NOGR from zero on every call, so repeated calls do not double-count.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' PERC adds only earnings flagged Totaliza, while NOGR adds earnings of class
                ' AJUSTE whether or not they are flagged, so one concept can count toward both.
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
    ''' DEDU is reset, then gets each deduction-type concept flagged Totaliza. It must run before
    ''' any routine that reads DEDU.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must already be computed. All three payment concepts are
    ''' cleared first, so only the one that matches the payment type holds the net.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCollectionConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim neto As Double = mCollectionConceptos.Item("PERC").Total - (mCollectionConceptos.Item("DEDU").Total)
            mCollectionConceptos.Item("CHEQ").Total = 0
            mCollectionConceptos.Item("TOTA").Total = 0
            mCollectionConceptos.Item("TARJ").Total = 0
            ' The payment type is trimmed and upper-cased before comparison. Any type other than
            ' the three listed leaves TARJ, CHEQ and TOTA at 0.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCollectionConceptos.Item("TARJ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCollectionConceptos.Item("CHEQ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCollectionConceptos.Item("TOTA").Total = neto
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same payment split as c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step first when there
    ''' are deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCollectionConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim neto As Double = mCollectionConceptos.Item("PERC").Total - (mCollectionConceptos.Item("DEDU").Total)
            Dim vRETORNO As Integer
            ' When DEDU is 0, CreaSobreGiro is not called and SGIRO keeps whatever value it
            ' already had.
            If mCollectionConceptos.Item("DEDU").Total <> 0 Then
                vRETORNO = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, neto, mPERIODO.Clave.Trim)
                ' SGIRO holds the overdraft as a positive amount. Example: PERC 800 and DEDU 1000
                ' give a net of −200 and SGIRO 200, while CHEQ, TARJ or TOTA still receives −200.
                If neto < 0 Then
                    Dim sobregiro As Double = neto * -1
                    mCollectionConceptos.Item("SGIRO").Total = sobregiro
                Else
                    mCollectionConceptos.Item("SGIRO").Total = 0
                End If
            End If
            mCollectionConceptos.Item("CHEQ").Total = 0
            mCollectionConceptos.Item("TOTA").Total = 0
            mCollectionConceptos.Item("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCollectionConceptos.Item("TARJ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCollectionConceptos.Item("CHEQ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCollectionConceptos.Item("TOTA").Total = neto
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payment only, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO, not minus
    ''' DEDU. For other payment types CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim mCollectionConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mCollectionConceptos.Item("CHEQ1").Total = (mCollectionConceptos.Item("PERC").Total - (mCollectionConceptos.Item("51").Total + mCollectionConceptos.Item("59").Total + mCollectionConceptos.Item("65").Total + mCollectionConceptos.Item("REDO").Total))
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' TOTA gets PERC minus DEDU only for cash payment. For other payment types TOTA is not
    ''' touched, so it keeps any earlier value.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim mCollectionConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mCollectionConceptos.Item("TOTA").Total = (mCollectionConceptos.Item("PERC").Total - (mCollectionConceptos.Item("DEDU").Total))
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' EXEN is rebuilt each call from the Exento of earnings whose Total is nonzero. Totaliza is
    ''' not checked here.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim TOTAL_EXENTO As Double
        Try
            TOTAL_EXENTO = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Then
                    TOTAL_EXENTO += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = TOTAL_EXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Nothing is written when FactorSubcidio is 0, so EXDED and EXNDE keep their previous totals.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCollectionConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim factor As Double = gPARAMS02.FactorSubcidio / 100
                ' The factor is a percentage. Example: EXEN 1000 with FactorSubcidio 30 gives 300
                ' for EXDED and the remaining 700 for EXNDE, as assigned below.
                Dim EXNDE As Double = mCollectionConceptos.Item("EXEN").Total * factor
                Dim EXDED As Double = mCollectionConceptos.Item("EXEN").Total - EXNDE
                mCollectionConceptos.Item("EXDED").Total = EXNDE
                mCollectionConceptos.Item("EXNDE").Total = EXDED
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates entirely to GENERA_PERCEPCION_GRAVADA_. Any exception from it is reported under
    ''' this routine's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds three accumulators from zero on each call: the 2% payroll tax (2%SN), its base (B2%N)
    ''' and an IETU base (BIETU).
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim COMPARE As String
        Try
            'B2%N SUMA DE: TOTAS LAS PERCEPCIONES CLASE NORMAL INCLUYE CLAVE CONCEPTOS 
            'LEIDAS DE LA TABLA PARAMETROS5 CAMPO 2%SN MULTIPLICADO POR EL PORCENTAJE 
            'LEIDO DEL MISMO CAMPO 
            '\si contiene los conceptos se suma el total de las percepciones conceptos 
            'excentas y gravadas cuando la clase del concepto es NORMAL\ 
            '2%SN = ('2%SN') * (B2%N / 100) 
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The key wrapped in commas is searched for in Conceptos2pSn, also wrapped in
                ' commas with its blanks removed, so only a whole key matches. A nonzero InStr
                ' position counts as True.
                COMPARE = "," & mCONCEPTO.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", COMPARE) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' Each qualifying total is multiplied directly by _2PorcientoSobreNomina, with
                    ' no division by 100 here, so the parameter must already hold the rate in the
                    ' scale the result needs.
                    mCONCEPTOS.Item("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += (mCONCEPTO.Total)
                End If
                ' The IETU base adds any concept whose key is listed in ConceptosIETU, with no
                ' check on type, Totaliza or zero total.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += (mCONCEPTO.Total)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS. It
    ''' zeroes CHEQ for card or cheque payment, and TOTA for every other payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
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

    ''' <summary>
    ''' Foreign-currency salary: runs only when concept 01A has at least one nonzero capture. It
    ''' derives 01A, then 61, then 50 in that order, because each step reads the one before it and
    ''' 50 also reads CHEQ.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc, mPERIODO1 As CLS_PERIODO, mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCONCEPTOS1 = mCONCEPTOS
            Dim DIAS_MES As Integer = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO1.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO1.FechaInicial))
            Dim TIPO_CAMBIO As Double = mCONCEPTOS1.Item("50").Total
            Dim mSUELDO_MENSUAL, mSUELDO_MENSUAL_DIF As Double
            If (mCONCEPTOS1.Item("01A").Cap1 <> 0 Or mCONCEPTOS1.Item("01A").Cap2 <> 0 Or mCONCEPTOS1.Item("01A").Cap3 <> 0) Then
                ' Cap1 is converted with gPARAMS02.TipoCambio, while Cap3 is taken as it is. If
                ' only Cap2 is set, the 01A total is not changed and the half-month amount stays
                ' 0.
                If mCONCEPTOS1.Item("01A").Cap1 <> 0 Then
                    mCONCEPTOS1.Item("01A").Total = mCONCEPTOS1.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    mSUELDO_MENSUAL = mCONCEPTOS1.Item("01A").Total / 2
                ElseIf mCONCEPTOS1.Item("01A").Cap3 <> 0 Then
                    mCONCEPTOS1.Item("01A").Total = mCONCEPTOS1.Item("01A").Cap3
                    mSUELDO_MENSUAL = mCONCEPTOS1.Item("01A").Total / 2
                End If


                ' A captured 61 value wins, checked as Cap1, then Cap2, then Cap3. Otherwise 61 is
                ' derived and saved back as a capture.
                If mCONCEPTOS1.Item("61").Cap1 <> 0 Then
                    mCONCEPTOS1.Item("61").Total = mCONCEPTOS1.Item("61").Cap1
                ElseIf mCONCEPTOS1.Item("61").Cap2 <> 0 Then
                    mCONCEPTOS1.Item("61").Total = mCONCEPTOS1.Item("61").Cap2
                ElseIf mCONCEPTOS1.Item("61").Cap3 <> 0 Then
                    mCONCEPTOS1.Item("61").Total = mCONCEPTOS1.Item("61").Cap3
                Else
                    ' Example: Cap1 1000 at an exchange rate of 20 gives 01A = 20000 and a
                    ' half-month amount of 10000. With 65A at 1500, 61 becomes 8500, which is
                    ' stored in Cap1 and recorded with InsertIncidencia.
                    mCONCEPTOS1.Item("61").Total = mSUELDO_MENSUAL - mCONCEPTOS1.Item("65A").Total
                    mCONCEPTOS1.Item("61").Cap1 = mCONCEPTOS1.Item("61").Total
                    mCONCEPTOS1.Item("61").Capturado = True
                    mCONCEPTOS1.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If


                If mCONCEPTOS1.Item("50").Cap1 <> 0 Then
                    ' Cap1 is overwritten with itself minus CHEQ, and the reduced value becomes
                    ' the total and is recorded again as an incidence.
                    mCONCEPTOS1.Item("50").Cap1 = mCONCEPTOS1.Item("50").Cap1 - mCONCEPTOS1.Item("CHEQ").Total
                    mCONCEPTOS1.Item("50").Total = mCONCEPTOS1.Item("50").Cap1
                    mCONCEPTOS1.Item("50").Capturado = True
                    mCONCEPTOS1.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf mCONCEPTOS1.Item("50").Cap2 <> 0 Then
                    mCONCEPTOS1.Item("50").Total = mCONCEPTOS1.Item("50").Cap2
                ElseIf mCONCEPTOS1.Item("50").Cap3 <> 0 Then
                    mCONCEPTOS1.Item("50").Total = mCONCEPTOS1.Item("50").Cap3
                Else
                    ' With no capture, 50 is 61 minus CHEQ. Continuing the example with CHEQ at
                    ' 3000, this gives 8500 − 3000 = 5500, stored as a capture.
                    mCONCEPTOS1.Item("50").Cap1 = mCONCEPTOS1.Item("61").Total - mCONCEPTOS1.Item("CHEQ").Total
                    mCONCEPTOS1.Item("50").Total = mCONCEPTOS1.Item("50").Cap1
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

#Region " METODOS PROTEGIDOS "
    ''' <summary>
    ''' Fills earnings that still have a zero Total from their captures and resets their tax split.
    ''' Earnings that already have a Total are left unchanged.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured earning takes its first nonzero value in the order Cap1, Cap2,
                    ' Cap3. An uncaptured earning stays at 0.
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
                    ' The class comparison is exact on the trimmed value. Only NORMAL earnings count as
                    ' fully taxable, and exempt amounts start at 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon.Trim = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub ' fnAplicaPercepciones

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 depending on Reglamento.
    ''' Any other value adds nothing. The buckets are only added to here, so they must be cleared
    ''' before a run.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 ' P
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 ' V
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 ' O
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub ' f_REGLAMENTO_IMPUESTOS

    ''' <summary>
    ''' Works on every deduction concept. A captured deduction takes its first nonzero capture. An
    ''' uncaptured one is computed by fnCALCULaSALDoCONCEPTo from the balances, but only when
    ''' AplicaSaldos is set and the concept manages a balance. Otherwise its Total is left
    ''' unchanged.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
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
                    ' Deductions are never split into taxable and exempt parts, so both are reset
                    ' to 0 on each pass.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
