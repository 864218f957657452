' Computes payroll provisions, employer charges, totals and net pay by reading and writing the
' Total of concepts in one keyed concept collection that is passed to every method. The formula
' functions depend on each other's results: the vacation provisions read DNOM, SEPD and DPEND, the
' SAR provision reads DAUS, and the net-pay step reads PERC and DEDU, so c_PERC_PERCEPCIONES_ and
' c_DEDU_DEDUCCIONES_ must run before c_CHEQ_NOMINA_ELECTRONICA2_. The protected helpers fill
' perception and deduction totals from captured amounts or balances before any sums are taken.
' Every method catches its own exceptions and shows the message in a message box instead of
' rethrowing, so any totals already written stay in place. The functions write their results into
' the collection and set no return value of their own.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_DECLARACIONES

Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

#Region "Funciones Propias del Formulario"

    ''' <summary>
    ''' Vacation provision: takes the vacation days for the worker's type and seniority from
    ''' dbTIPOSINTEGRACION, prorates them over a year by the days summed from DNOM, SEPD and DPEND
    ''' plus any extra day, and multiplies by the daily salary. With 12 vacation days, DNOM 15, SEPD
    ''' and DPEND 0, one extra day and a daily salary of 300: 12 / 365 * 16 * 300 = 157.81. The "/"
    ''' operator divides as floating point, so 12 / 365 is not truncated to zero.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oRow() As System.Data.DataRow
        Dim lDIAS_VACACIONES As Integer
        Dim Antiguedad As Integer
        Dim mCONCEPTO_DNOM As Integer

        Dim oTRABAJADORc As CLS_TRABAJADORc
        Dim oPeriodo As CLS_PERIODO
        Dim ColConcepto As CLS_COLLECTION_CONCEPTOS
        Dim dComisionBase As Double
        Dim iDIAS_MES As Integer
        Dim iBandera2 As Integer
        Dim bBANDERA_INTEGRAR_SEXTO As Boolean

        Try

            ColConcepto = mCONCEPTOS
            oTRABAJADORc = mTRABAJADOR
            oPeriodo = mPERIODO

            iBandera2 = IIf(Mid$(oPeriodo.Categoria, 1, 1) = "S", 1, 0)

            ' Day count of the month the period starts in; only a 31-day month can trigger the
            ' extra day below.
            iDIAS_MES = System.DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))

            lDIAS_VACACIONES = 0


            ' All five conditions must hold: a 31-day month, a category starting with "Q", a
            ' month-end period, a worker type starting with "C", and the PagoConfianza parameter
            ' set. Only then is one extra day added to the days used below.
            bBANDERA_INTEGRAR_SEXTO = (iDIAS_MES = 31 And Mid$(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And _
                                      Mid$(oTRABAJADORc.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza)

            If bBANDERA_INTEGRAR_SEXTO Then
                lDIAS_VACACIONES = 1
            End If

            ' Completed years of service up to the period end, plus one. Hired in December
            ' with a period ending the next January gives 0 + 1 = 1.
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Seniority is compared as quoted text in the DataTable filter, and only the first
            ' matching row is used; with no match the provision stays 0.
            oRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Antiguedad & "'")
            If oRow.Length > 0 Then

                mCONCEPTO_DNOM = oRow(0)("dias_vacaciones")
                dComisionBase = ((mCONCEPTO_DNOM / 365) * (ColConcepto.Item("DNOM").Total + ColConcepto.Item("SEPD").Total + ColConcepto.Item("DPEND").Total + lDIAS_VACACIONES)) * mTRABAJADOR.SueldoDiario

            End If
            ' Written on every pass that reaches here, so PVAC becomes 0 when the table has no row
            ' for this type and seniority.
            ColConcepto.Item("PVAC").Total = dComisionBase

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' SAR provision: 2% of the integrated salary over the period's days, plus the same extra day
    ''' as the vacation provision, minus the days in DAUS. With 15 period days, one extra day, DAUS
    ''' 2 and an integrated salary of 400: (15 + 1 - 2) * 400 * 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ColConcepto As CLS_COLLECTION_CONCEPTOS
        Dim lDias_BaseSar As Integer
        Dim dProvisionSar As Double
        Dim oTRABAJADORc As CLS_TRABAJADORc
        Dim oPeriodo As CLS_PERIODO
        Dim lDAUS As Integer
        Dim lDIAS_MES As Integer
        Dim lDIAS_BONO As Integer
        Dim bBANDERA_INTEGRAR_SEXTO As Boolean


        Try

            ColConcepto = mCONCEPTOS
            oTRABAJADORc = mTRABAJADOR
            oPeriodo = mPERIODO

            lDIAS_MES = System.DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))

            lDIAS_BONO = 0

            bBANDERA_INTEGRAR_SEXTO = (lDIAS_MES = 31 And Mid$(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And _
                                                          Mid$(oTRABAJADORc.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza)

            If bBANDERA_INTEGRAR_SEXTO Then
                lDIAS_BONO = 1
            End If


            ' Held in an Integer, so a fractional DAUS total is rounded to a whole number of days.
            lDAUS = ColConcepto.Item("DAUS").Total


            ' Nothing floors this at zero; DAUS larger than the period days gives a negative base
            ' and a negative provision.
            lDias_BaseSar = (mPERIODO.Dias + lDIAS_BONO) - lDAUS

            dProvisionSar = (mTRABAJADOR.SueldoIntegrado * lDias_BaseSar) * 0.02

            ColConcepto.Item("SAR").Total = dProvisionSar


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Vacation premium provision: the same prorated vacation amount as PVAC, without the extra
    ''' day, times the premium percentage from the same table row. With 12 days, DNOM 15, daily
    ''' salary 300 and 25 percent: 12 / 365 * 15 * 300 * 0.25 = 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oRow() As System.Data.DataRow
        Dim Antiguedad As Integer
        Dim mCONCEPTO_DNOM As Integer
        Dim dPorcentajePrima As Double
        Dim ColConcepto As CLS_COLLECTION_CONCEPTOS
        Dim dProvisionPrimaVacaciones As Double
        Dim iBandera2 As Integer

        Try

            ColConcepto = mCONCEPTOS


            iBandera2 = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            oRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Antiguedad & "'")
            If oRow.Length > 0 Then

                mCONCEPTO_DNOM = oRow(0)("dias_vacaciones")
                ' Read as a percentage and divided by 100 in the formula below.
                dPorcentajePrima = oRow(0)("porcentaje_prima")

                dProvisionPrimaVacaciones = ((mCONCEPTO_DNOM / 365) * (ColConcepto.Item("DNOM").Total + ColConcepto.Item("SEPD").Total + ColConcepto.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (dPorcentajePrima / 100)

            End If

            ' Like PVAC, set to 0 when no table row matches.
            ColConcepto.Item("PROPV").Total = dProvisionPrimaVacaciones

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Accumulates the payroll-tax base and amount (B2%N and 2%SN) from perceptions listed in
    ''' Conceptos2pSn, and the IETU base (BIETU) from any concept listed in ConceptosIETU. The three
    ''' targets are reset first so a repeated run does not add twice. With listed perceptions of
    ''' 1000 and 500 and a rate of 0.02, B2%N is 1500 and 2%SN is 30.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSTR As String
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' The key wrapped in commas is searched for in Conceptos2pSn, also wrapped in
                ' commas, so only a whole key matches. A nonzero InStr position counts as a match.
                mSTR = mCONCEPTO.Clave.Trim & ","

                '2 % s/n
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mSTR) And (mCONCEPTO.TipoConcepto.Trim = "P") And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' The rate parameter is used directly as a multiplier, not divided by 100.
                    mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total = mCONCEPTOS.Item("B2%N").Total + mCONCEPTO.Total
                End If

                'Percepciones y deducciones sujetas a reportar a la ietu
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    ' Unlike the 2% test, this one has no type, nonzero or Totaliza condition, so
                    ' listed deductions add their totals too.
                    mCONCEPTOS.Item("BIETU").Total = mCONCEPTOS.Item("BIETU").Total + mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums perceptions marked Totaliza into PERC, and separately all perceptions of class AJUSTE
    ''' into NOGR whether or not they are marked Totaliza. Both targets are zeroed first so
    ''' rerunning gives the same sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO

        'sumar percepciones
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P") And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total = mCONCEPTOS.Item("PERC").Total + mCONCEPTO.Total
                End If
                If (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.ClaseCon.Trim = "AJUSTE") Then
                    mCONCEPTOS.Item("NOGR").Total = mCONCEPTOS.Item("NOGR").Total + mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums deductions marked Totaliza into DEDU, zeroing it first; c_CHEQ_NOMINA_ELECTRONICA2_
    ''' reads the result.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO

        'sumar deducciones
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "D") And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total = mCONCEPTOS.Item("DEDU").Total + mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, both of which must already be summed. The balance goes
    ''' unchanged, even when negative, to one of TARJ, CHEQ or TOTA chosen by payment type, compared
    ''' case-insensitively; any other payment type leaves all three at 0. With PERC 5000 and DEDU
    ''' 5600 the balance is -600, SGIRO becomes 600 and a cheque worker's CHEQ is -600.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mBALANCE As Double
        Dim lSEC As Integer
        Dim dSobreGiro As Double

        Dim oTRABAJADORc As CLS_TRABAJADORc
        Dim oPeriodo As CLS_PERIODO
        Dim ColConcepto As CLS_COLLECTION_CONCEPTOS
        Try

            ColConcepto = mCONCEPTOS
            oTRABAJADORc = mTRABAJADOR
            oPeriodo = mPERIODO

            mBALANCE = ColConcepto.Item("PERC").Total - ColConcepto.Item("DEDU").Total


            ' The overdraft is recorded and SGIRO recalculated only when there are deductions;
            ' with DEDU at 0, SGIRO keeps whatever total it had.
            If ColConcepto.Item("DEDU").Total <> 0 Then
                ' Passes the worker key, the period's current sequence and key, and the balance
                ' whether or not it is negative.
                lSEC = CLS_CONCEPTO.CreaSobreGiro(oTRABAJADORc.Clave.Trim(), oPeriodo.SecuenciaActual, mBALANCE, oPeriodo.Clave.Trim())

                If mBALANCE < 0 Then
                    dSobreGiro = mBALANCE * -1
                    ColConcepto.Item("SGIRO").Total = dSobreGiro
                Else
                    ColConcepto.Item("SGIRO").Total = 0
                End If
            End If

            ' A captured SGIRO overrides the computed one with its Cap1 amount, whatever the DEDU
            ' branch did.
            If ColConcepto.Item("SGIRO").Capturado Then ColConcepto.Item("SGIRO").Total = ColConcepto.Item("SGIRO").Cap1

            ' Cleared first so a change of payment type between runs leaves no stale amount in the
            ' other two.
            ColConcepto.Item("CHEQ").Total = 0
            ColConcepto.Item("TOTA").Total = 0
            ColConcepto.Item("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                ColConcepto.Item("TARJ").Total = mBALANCE
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                ColConcepto.Item("CHEQ").Total = mBALANCE
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                ColConcepto.Item("TOTA").Total = mBALANCE
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Zeroes the three payout concepts so nothing is paid for the period, leaving every other
    ''' total as it is.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS.Item("CHEQ").Total = 0
            mCONCEPTOS.Item("TOTA").Total = 0
            mCONCEPTOS.Item("TARJ").Total = 0

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of a concept to PGR1, PGR2 or PGR3 according to
    ''' its Reglamento value; any other value adds nothing. Total 1000 with Exento 300 adds 700. The
    ''' targets are never reset here, so the caller must clear them before a pass, and calling twice
    ''' for one concept adds it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iREGLAMENTO As Integer
        Dim mCONCEPTO_REGLAMENTO As CLS_CONCEPTO
        Try
            iREGLAMENTO = mCONCEPTO.Reglamento
            Select Case iREGLAMENTO
                Case enREGLAMENTO_IMPUESTOS.Prestaciones
                    mCONCEPTO_REGLAMENTO = mCONCEPTOS.Item("PGR1")
                    mCONCEPTO_REGLAMENTO.Total = mCONCEPTO_REGLAMENTO.Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case enREGLAMENTO_IMPUESTOS.Salario
                    mCONCEPTO_REGLAMENTO = mCONCEPTOS.Item("PGR2")
                    mCONCEPTO_REGLAMENTO.Total = mCONCEPTO_REGLAMENTO.Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case enREGLAMENTO_IMPUESTOS.Ninguno
                    mCONCEPTO_REGLAMENTO = mCONCEPTOS.Item("PGR3")
                    mCONCEPTO_REGLAMENTO.Total = mCONCEPTO_REGLAMENTO.Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills each perception whose Total is still 0 from its captured amounts and resets its tax
    ''' split; perceptions that already have a total are left alone. Only the concept collection is
    ''' read.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            For Each mCONCEPTO In mCONCEPTOS
                'Percepciones
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "P") And (mCONCEPTO.Total = 0) Then
                    ' Amounts of 0 count as empty, so Cap1 = 0 falls through to Cap2 and Cap3, and
                    ' all three empty gives 0. A perception that is not captured keeps its 0 Total
                    ' but still has Exento and Gravado reset below.
                    If mCONCEPTO.Capturado Then
                        '--si hay algun monto incriptado en cap1 se manda a ese
                        '--si hay algun monto incriptado en cap2 se manda a ese
                        '--si hay algun monto incriptado en cap3 se manda a ese
                        If mCONCEPTO.Cap1 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap1 _
                        Else If mCONCEPTO.Cap2 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap2 _
                        Else If mCONCEPTO.Cap3 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap3 _
                        Else mCONCEPTO.Total = 0
                    End If

                    mCONCEPTO.Exento = 0
                    ' Only class exactly "NORMAL", compared without trimming, is taxed on its
                    ' whole total; every other class ends with neither an exempt nor a taxed part.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the perception pass, each deduction is handled whatever its current Total: a captured
    ''' one takes its first nonzero Cap amount or 0, and otherwise, when AplicaSaldos is set and the
    ''' concept keeps a balance, fnCALCULaSALDoCONCEPTo works it out from mSALDOS for the given
    ''' operation.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            For Each mCONCEPTO In mCONCEPTOS
                'Deducciones
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "D") Then
                    If mCONCEPTO.Capturado Then
                        '--si hay algun monto incriptado en cap1 se manda a ese
                        '--si hay algun monto incriptado en cap2 se manda a ese
                        '--si hay algun monto incriptado en cap3 se manda a ese
                        If mCONCEPTO.Cap1 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap1 _
                        Else If mCONCEPTO.Cap2 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap2 _
                        Else If mCONCEPTO.Cap3 <> 0 Then mCONCEPTO.Total = mCONCEPTO.Cap3 _
                        Else mCONCEPTO.Total = 0

                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions are never split into exempt and taxed parts.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of the hire date that lies before the current time: this
    ''' year's date if the day count from it to now is positive, otherwise last year's. A hire day
    ''' later in the year than today therefore yields last year's anniversary.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime

        Dim MES As Integer = FechaIngreso.Month
        Dim DIA As Integer = FechaIngreso.Day
        Dim FECHA_SE As DateTime
        Dim SE As Integer
        Dim strFecha As String

        If MES = 2 And DIA = 29 And Not System.DateTime.IsLeapYear(DateTime.Now.Year) Then
            ' The date is built as day/month/year text and parsed in that exact order. A 29
            ' February hire date becomes the 28th in a non-leap year.
            strFecha = (DIA - 1) & "/" & MES & "/" & DateTime.Now.Year.ToString()
        Else
            strFecha = DIA & "/" & MES & "/" & DateTime.Now.Year.ToString()
        End If

        ' ParseExact with this format and the invariant culture reads the day first, independent
        ' of the machine's regional settings.
        FECHA_SE = DateTime.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' Counts days from this year's anniversary at midnight to now; an anniversary still ahead
        ' gives a negative count.
        SE = DateDiff(DateInterval.Day, FECHA_SE, DateTime.Now)

        If SE > 0 Then
            Return FECHA_SE
        Else
            ' Last year gets the same 29 February handling, checked against last year's leap
            ' status.
            If MES = 2 And DIA = 29 And Not System.DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                strFecha = (DIA - 1) & "/" & MES & "/" & (DateTime.Now.Year - 1)
            Else
                strFecha = DIA & "/" & MES & "/" & (DateTime.Now.Year - 1)
            End If

            Return DateTime.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If


    End Function
#End Region

End Class
