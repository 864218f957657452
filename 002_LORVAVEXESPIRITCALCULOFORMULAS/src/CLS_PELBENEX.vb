' Calculates one worker's payroll concepts for a period. Each function looks up one concept in the
' mCONCEPTOS collection by key and sets its Total, Exento and Gravado. The functions share state
' through that collection: entries such as DNOM, DVIG, SEPD and the DIAS* keys hold day counts.
' Captured Cap1 values are written to them, and concepts that were not captured read their days
' back from them. p_02_SeptimoDia can read concept "01".Total, so p_01_Sueldo has to run before
' it. Each function catches its own exceptions and shows them in a message box, which can leave
' the collection partly updated; none declares a return type or returns a value.
Imports System.Windows.Forms


#Region "Pelbenex"
Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO
#Region "EMPViva"

    Private OPERACION As String


#Region "MOTORES DE NOMINA"


#Region "PERCEPCIONES"
    ''' <summary>
    ''' Sets concept 01 from day counts. A captured Cap1 is days times SueldoDiario, a captured Cap2
    ''' is a fixed amount, and anything else is zero. When 01 is not captured, the days come from
    ''' DVIG or DNOM. Example: SueldoDiario 300 and a captured Cap1 of 7 give DNOM.Total 7, Total
    ''' 2100 and Gravado 2100, and PGR1 grows by 2100. The modo argument only matters on the
    ''' uncaptured path, where only "N" allows the special daily-wage total.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR

                Dim mCNO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO

                'SUELDO
                If mCNO("01").Capturado Then
                    ' A captured day count also overwrites DNOM.Total, so later concepts that add
                    ' to DNOM (p_02_SeptimoDia does) start from these days.
                    If mCNO("01").Cap1 <> 0 Then
                        mCNO("DNOM").Total = mCNO("01").Cap1
                        mCNO("01").Total = .SueldoDiario * mCNO("01").Cap1
                    ElseIf mCNO("01").Cap2 <> 0 Then
                        mCNO("01").Total = mCNO("01").Cap2
                    Else
                        mCNO("01").Total = 0
                    End If
                Else
                    ' A captured DVIG takes priority over the PagoVigencia setting and skips the
                    ' kardex check entirely.
                    If mCNO("DVIG").Capturado Then
                        mCNO("01").Cap1 = mCNO("DVIG").Total
                        mCNO("01").Total = .SueldoDiario * mCNO("01").Cap1
                    Else
                        ' Only the exact text "NO" selects DNOM days; any other setting value
                        ' falls through to DVIG days.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mCNO("01").Cap1 = mCNO("DNOM").Total
                        Else
                            'PAGA VIGENCIA
                            mCNO("01").Cap1 = mCNO("DVIG").Total
                        End If
                        ' The kardex load on the worker runs before the validation call below, and
                        ' both act on the same worker object; keep that order if the block is
                        ' moved.
                        .LoadKardexBasico()
                        ' And (not AndAlso) evaluates the validation call even when modo is not
                        ' "N". When both hold, Total is taken from vig_sueldo_diario after the
                        ' movement routine runs, not from SueldoDiario times Cap1, although Cap1
                        ' still keeps the day count set above.
                        If .GetValidaSueldosVigenciaMovimiento(.ClaveCompania.Trim, mPER.TipoNomina.ToString.Trim) = True And modo = "N" Then
                            .MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPER.TipoNomina.ToString.Trim)
                            mCNO("01").Total = .vig_sueldo_diario
                        Else
                            mCNO("01").Total = .SueldoDiario * mCNO("01").Cap1
                        End If
                    End If
                End If
                ' Exento is fixed at zero, so the whole Total is reported as Gravado.
                mCNO("01").Exento = 0
                mCNO("01").Gravado = mCNO("01").Total - mCNO("01").Exento

                ' PGR1 is accumulated with +=, so running this twice for the same worker without
                ' resetting PGR1 counts the salary twice.
                mCNO("PGR1").Total += mCNO("01").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 02, but only for periods whose Categoria starts with "S". Total is cleared
    ''' first, so every other category ends with Total 0, while Exento and Gravado keep whatever
    ''' values they already had.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODOA As CLS_PERIODO = mPERIODO

            Dim mCPTO As CLS_CONCEPTO
            mCPTO = mCONCEPTOS("02")
            mCPTO.Total = 0

            ' The test compares only the first character, and the comparison is case-sensitive.
            If Mid(mPERIODOA.Categoria, 1, 1) = "S" Then
                'SOLO DEBE PAGAR EN SEMANAL
                If mCPTO.Capturado Then 'Si el dia fue capturado
                    ' Captured days pay days times SueldoDiario, add to DNOM.Total (which
                    ' p_01_Sueldo set) and replace SEPD.Total. Example: Cap1 1 and SueldoDiario
                    ' 300 give Total 300, and DNOM goes from 7 to 8.
                    If mCPTO.Cap1 <> 0 Then
                        mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += mCPTO.Cap1
                        mCONCEPTOS("SEPD").Total = mCPTO.Cap1
                    ElseIf mCPTO.Cap2 <> 0 Then
                        mCPTO.Total = mCPTO.Cap2
                    ElseIf mCPTO.Cap3 <> 0 Then
                        mCPTO.Total = mCPTO.Cap3
                    Else
                        mCPTO.Total = 0
                    End If
                Else
                    ' On the uncaptured path Cap1 is only recorded for display; neither total
                    ' formula below uses it.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mCPTO.Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        'PAGA VIGENCIA
                        mCPTO.Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    mTRABAJADOR.LoadKardexBasico()
                    ' With a positive validation, Total is 01.Total times 0.1666, for example 2100
                    ' × 0.1666 = 349.86. Otherwise it is SueldoDiario / 6 × DVIG.Total, for
                    ' example 300 / 6 × 7 = 350. Unlike p_01_Sueldo there is no modo check here,
                    ' and the DVIG days are used whatever PagoVigencia says.
                    If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODOA.TipoNomina.ToString.Trim) = True Then
                        mCPTO.Total = mCONCEPTOS("01").Total * 0.1666
                    Else
                        mCPTO.Total = (mTRABAJADOR.SueldoDiario / 6) * mCONCEPTOS("DVIG").Total
                    End If
                End If
                ' Exento is zero here too, so Gravado equals Total; this concept is not added to
                ' PGR1.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the deduction for concept 02A. A captured Cap1 is a day count: it is stored in
    ''' DIASF.Total and charged as negative days times SueldoDiario, so 2 days at 300 give -600. A
    ''' captured Cap2 or Cap3 is used as an amount, and the first nonzero one wins. When 02A is not
    ''' captured, the days are read back from DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'FALTAS INJUSTIFICADAS
            Dim mCPTO As CLS_CONCEPTO = mCONCEPTOS("02A")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DIASF").Total
                mCPTO.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' Exento is zero, so the whole negative Total becomes Gravado, which lowers the
            ' taxable amount.
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same deduction pattern as p_02A_FaltaInjust, with DINCAP as the shared day
    ''' count. For example, 3 captured days at a SueldoDiario of 250 give -750 and DINCAP.Total 3.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '****** INCAPACIDADES ENFERMEDAD GENERAL
            Dim mCPTO As CLS_CONCEPTO = mCONCEPTOS("02B")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DINCAP").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DINCAP").Total
                mCPTO.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same deduction pattern with DIASM as the shared day count; captured days are
    ''' negated, and Cap2 and Cap3 amounts keep their entered sign.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '****** INCAPACIDADES MATERNIDAD
            Dim mCPTO As CLS_CONCEPTO = mCONCEPTOS("02C")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DIASM").Total
                mCPTO.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same deduction pattern with DIAST as the shared day count; a Cap1 of 0 falls
    ''' through to Cap2, then Cap3, then zero.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '****** INCAPACIDADES RIESGO DE TRABAJO 
            Dim mCPTO As CLS_CONCEPTO
            mCPTO = mCONCEPTOS("02D")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DIAST").Total
                mCPTO.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same deduction pattern with DIASO as the shared day count. For example, 1
    ''' captured day at 300 gives -300.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCPTO As CLS_CONCEPTO
            mCPTO = mCONCEPTOS("02E")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DIASO").Total
                mCPTO.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same deduction pattern with DIASP as the shared day count; Cap1 days are
    ''' negated, and Cap2 and Cap3 are used as entered.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '**** PAGO DE PERMISO SIN SUELDO 
            Dim mCPTO As CLS_CONCEPTO
            mCPTO = mCONCEPTOS("02F")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DIASP").Total
                mCPTO.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same deduction pattern with DIASR. Cap1 is multiplied by the full SueldoDiario
    ''' like the other day counts, so 0.5 at 300 gives -150.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '**** RETARDOS 
            Dim mCPTO As CLS_CONCEPTO
            mCPTO = mCONCEPTOS("02G")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DIASR").Total
                mCPTO.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same deduction pattern with DIASS as the shared day count.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '**** DIAS DE SUSPENSIÓN  
            Dim mCPTO As CLS_CONCEPTO
            mCPTO = mCONCEPTOS("02H")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DIASS").Total
                mCPTO.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern, but the result is positive: captured days are stored in DIASC and
    ''' paid as days times SueldoDiario, so 2 days at 300 give 600. The result is not added to PGR1.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '**** PERMISO CON SUELDO
            Dim mCPTO As CLS_CONCEPTO
            mCPTO = mCONCEPTOS("02I")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASC").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DIASC").Total
                mCPTO.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Positive pattern for concept 02J with DIASX as the shared day count. Captured Cap1 days are
    ''' paid at SueldoDiario, and Cap2 or Cap3 are taken as amounts. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '**** DESCANSO X VAC 
            Dim mCPTO As CLS_CONCEPTO
            mCPTO = mCONCEPTOS("02J")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASX").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DIASX").Total
                mCPTO.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
    'DESCANSO X VAC
    Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Also writes concept 02J, but a captured Cap1 is used directly as the amount rather than
        ' as days, and the result is added to PGR1. Because this and p_02J_DescansoXVac both set
        ' 02J.Total, whichever runs last decides its value.
        Try
            With mCONCEPTOS
                If .Item("02J").Capturado Then
                    .Item("02J").Total = .Item("02J").Cap1
                Else
                    ' If not captured, it pays DIASX days at SueldoDiario, as p_02J_DescansoXVac
                    ' does.
                    .Item("02J").Cap1 = .Item("DIASX").Total
                    .Item("02J").Total = .Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If
                ' PGR1 is accumulated, so each call adds 02J.Total again.
                .Item("PGR1").Total += .Item("02J").Total
                .Item("02J").Exento = 0
                .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets Total, taken as an amount. Otherwise Total keeps whatever value it
    ''' already had, and that value is still added to PGR1. For example, a leftover Total of 120
    ''' adds 120 on every call.
    ''' </summary>
    Public Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("02K").Capturado Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                .Item("PGR1").Total += .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same deduction pattern with DIASJ as the shared day count: captured days are
    ''' negated, and Cap2 and Cap3 amounts are used as entered.
    ''' </summary>
    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCPTO As CLS_CONCEPTO = mCONCEPTOS("02L")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASJ").Total = mCPTO.Cap1
                    ' Captured days are written to DIASJ, which the uncaptured branch reads.
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                ' If not captured, Cap1 mirrors DIASJ.Total and Total charges those days
                ' negatively.
                mCPTO.Cap1 = mCONCEPTOS("DIASJ").Total
                mCPTO.Total = mCONCEPTOS("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same deduction pattern with DIASU as the shared day count. For example, 4
    ''' captured days at 200 give -800.
    ''' </summary>
    Public Function p_02U_PermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCPTO As CLS_CONCEPTO = mCONCEPTOS("02U")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASU").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                ' If not captured, the days come from DIASU.Total.
                mCPTO.Cap1 = mCONCEPTOS("DIASU").Total
                mCPTO.Total = mCONCEPTOS("DIASU").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02U_PermisoSinGoceApoyo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Positive pattern with DIASZ as the shared day count: captured days are paid at SueldoDiario
    ''' and are not negated. The result is not added to PGR1.
    ''' </summary>
    Public Function p_02Z_PermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCPTO As CLS_CONCEPTO
            mCPTO = mCONCEPTOS("02Z")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASZ").Total = mCPTO.Cap1
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            Else
                ' If not captured, Cap1 mirrors DIASZ.Total and Total pays those days.
                mCPTO.Cap1 = mCONCEPTOS("DIASZ").Total
                mCPTO.Total = mCONCEPTOS("DIASZ").Total * mTRABAJADOR.SueldoDiario
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02Z_PermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts days from concept 02M, but only when it is captured: Cap1 days are negated at
    ''' SueldoDiario, and Cap2 is an amount. No day-count entry is written. When 02M is not
    ''' captured, Total keeps its existing value and only Exento and Gravado are refreshed.
    ''' </summary>
    Public Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCPTO As CLS_CONCEPTO = mCONCEPTOS("02M")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCPTO.Total = mCPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                Else
                    mCPTO.Total = 0
                End If
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is used directly as the amount, with no SueldoDiario factor. When 02P is not
    ''' captured, DPXP.Total days are paid at SueldoDiario, so 5 days at 300 give 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCPTO As CLS_CONCEPTO = mCONCEPTOS("02P")
            If mCPTO.Capturado Then 'Si el dia fue capturado
                If mCPTO.Cap1 <> 0 Then
                    mCPTO.Total = mCPTO.Cap1
                Else
                    mCPTO.Total = 0
                End If
            Else
                mCPTO.Cap1 = mCONCEPTOS("DPXP").Total
                mCPTO.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            mCPTO.Exento = 0
            mCPTO.Gravado = mCPTO.Total - mCPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region
#End Region


#End Region
End Class
#End Region
