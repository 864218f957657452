' Payroll formula routines for one worker and one period, each reading and writing the Total,
' capture, exempt and taxable fields of concepts looked up by code in the shared
' CLS_COLLECTION_CONCEPTOS, with global settings taken from gPARAMS02. The c_ functions return no
' value; their whole effect is on the collection, so a formula sees only what earlier ones stored.
' For example, PERC and DEDU feed the payment splits CHEQ, TARJ, TOTA, CHEQ1 and SGIRO, EXEN feeds
' EXDED and EXNDE, and DAUS feeds SAR. The protected subs fill perception and deduction totals
' from captured amounts or balances and reset their exempt and taxable parts, which the totalling
' formulas then sum. Each routine catches its own exceptions and shows the message in a dialog
' instead of rethrowing, so totals written before a failure stay in place and the caller
' continues.
Option Strict Off
Option Explicit On

Imports MINETRA.CONEXION
Imports MINETRA.CONEXION2
Imports MINETRA.LOGIC


Imports ESPIRIT.CORE
Imports ESPIRIT.MTTO
Imports ESPIRIT.MOD_GLOBAL
Imports ESPIRIT.MOD_FUNCIONES
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports LORVAVEX.MOD_FUNCIONES_S
Imports LORVAVEX.FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES


Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Stores the SAR provision as 2% of the worker's integrated salary over the period's paid days
    ''' minus absence days, adding one day in the case described below.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_AUX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mTRABAJADOR
                ' Inside this nested With, the dotted members .FechaInicial, .Categoria, .IsMesFin
                ' and .Dias resolve against the period, the innermost With, not the worker.
                With mPERIODO
                    Dim iMes As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    Dim x As Integer = 0
                    ' The extra day is added only when all five conditions hold: the month has 31
                    ' days, the category starts with Q, it is the month-end period, the worker
                    ' type starts with C, and PagoConfianza is on.
                    If iMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        x = 1
                    End If

                    ' DAUS must already hold the absence days; c_NO_CALCULADO_INCAPACITADO fills
                    ' it from the worker. Assigning the Double total to an Integer rounds it to a
                    ' whole number.
                    Dim DiasAusentismo As Integer = mCONCEPTOS_AUX("DAUS").Total
                    Dim importe As Double
                    ' Example: integrated salary 500, 15 days, x = 1 and 2 absence days give 500 *
                    ' 14 * 0.02 = 140.
                    importe = mTRABAJADOR.SueldoIntegrado * (.Dias + x - DiasAusentismo) * 0.02

                    mCONCEPTOS_AUX("SAR").Total = importe

                End With
            End With
        Catch exm As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & exm.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to the fixed amount 210 only for active SAB workers of company 003 and branch 043;
    ''' for anyone else AYDE keeps whatever total it already had.
    ''' </summary>
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_AUX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mTRABAJADOR
                If .Activo = True Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                            mCONCEPTOS_AUX("AYDE").Total = 210
                        End If
                    End If
                End If
            End With
        Catch exm As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & exm.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC as the sum of all totalling perception concepts, and NOGR as the sum of
    ''' perception concepts of class AJUSTE, whether or not they totalise.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO_AUX As CLS_CONCEPTO

            ' Both accumulators are zeroed first, so repeated runs do not double the sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO_AUX In mCONCEPTOS
                If mCONCEPTO_AUX.TipoConcepto.Trim = "P" And mCONCEPTO_AUX.Totaliza = True Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + mCONCEPTO_AUX.Total
                End If
                ' A concept can count in both sums; for example, a totalling AJUSTE perception of
                ' 300 adds 300 to PERC and 300 to NOGR.
                If mCONCEPTO_AUX.TipoConcepto.Trim = "P" And mCONCEPTO_AUX.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total = mCONCEPTOS("NOGR").Total + mCONCEPTO_AUX.Total
                End If
            Next
        Catch exm As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & exm.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every deduction concept (type D) flagged to totalise.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO_AUX As CLS_CONCEPTO

            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO_AUX In mCONCEPTOS
                If mCONCEPTO_AUX.TipoConcepto.Trim = "D" And mCONCEPTO_AUX.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total = mCONCEPTOS("DEDU").Total + mCONCEPTO_AUX.Total
                End If
            Next mCONCEPTO_AUX
        Catch exm As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & exm.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts the net pay, PERC minus DEDU, into exactly one of TARJ, CHEQ or TOTA according to the
    ''' worker's payment type, compared in upper case after trimming.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_AUX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim total As Double = mCONCEPTOS_AUX("PERC").Total - mCONCEPTOS_AUX("DEDU").Total

            ' All three targets are zeroed first; with any other payment type they all stay zero.
            ' A negative net is stored as is.
            mCONCEPTOS_AUX("CHEQ").Total = 0
            mCONCEPTOS_AUX("TOTA").Total = 0
            mCONCEPTOS_AUX("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCONCEPTOS_AUX("TARJ").Total = total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS_AUX("CHEQ").Total = total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCONCEPTOS_AUX("TOTA").Total = total
            End If

        Catch exm As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & exm.Message)
        End Try

    End Function
    ''' <summary>
    ''' Does the same payment split as c_CHEQ_NOMINA_ELECTRONICA_ and also handles an overdraft
    ''' whenever there are deductions.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_AUX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim total As Double = mCONCEPTOS_AUX("PERC").Total - mCONCEPTOS_AUX("DEDU").Total

            With mPERIODO
                With mTRABAJADOR

                    ' With DEDU at zero, CreaSobreGiro is not called and SGIRO keeps its previous
                    ' total.
                    If Not mCONCEPTOS_AUX("DEDU").Total = 0 Then
                        Dim X As Integer
                        ' The overdraft is registered through CLS_CONCEPTO.CreaSobreGiro with the
                        ' worker key, the period's current sequence, the net amount and the period
                        ' key.
                        X = CLS_CONCEPTO.CreaSobreGiro(.Clave.Trim, mPERIODO.SecuenciaActual, total, mPERIODO.Clave.Trim)
                        ' Example: PERC 1000 and DEDU 1200 give a net of -200, so SGIRO becomes
                        ' 200 and a card payer's TARJ becomes -200.
                        If total < 0 Then
                            Dim SobreGiro As Double = total * -1
                            mCONCEPTOS_AUX("SGIRO").Total = SobreGiro
                        Else
                            mCONCEPTOS_AUX("SGIRO").Total = 0
                        End If

                    End If
                    mCONCEPTOS_AUX("CHEQ").Total = 0
                    mCONCEPTOS_AUX("TOTA").Total = 0
                    mCONCEPTOS_AUX("TARJ").Total = 0

                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                        mCONCEPTOS_AUX("TARJ").Total = total
                    ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        mCONCEPTOS_AUX("CHEQ").Total = total
                    ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        mCONCEPTOS_AUX("TOTA").Total = total
                    End If
                End With
            End With
        Catch exm As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & exm.Message)
        End Try

    End Function
    ''' <summary>
    ''' For card or cheque payers only, sets CHEQ1 to PERC less the totals of concepts 51, 59, 65
    ''' and REDO; cash payers' CHEQ1 is left unchanged.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                Dim mCONCEPTOS_AUX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mCONCEPTOS_AUX("CHEQ1").Total = mCONCEPTOS_AUX("PERC").Total - (mCONCEPTOS_AUX("51").Total + mCONCEPTOS_AUX("59").Total + mCONCEPTOS_AUX("65").Total + mCONCEPTOS_AUX("REDO").Total)

            End If

        Catch exm As Exception
            MessageBox.Show("c_CHEQ1_ : " & exm.Message)
        End Try
    End Function


    ''' <summary>
    ''' For cash payers only, sets TOTA to PERC minus DEDU; other payment types leave TOTA
    ''' unchanged.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim mCONCEPTOS_AUX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mCONCEPTOS_AUX("TOTA").Total = mCONCEPTOS_AUX("PERC").Total - mCONCEPTOS_AUX("DEDU").Total

            End If

        Catch exm As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & exm.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the exempt part of the selected concepts into EXEN, overwriting the previous total.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim exen As Double = 0
            Dim mCONCEPTO_AUX As CLS_CONCEPTO

            For Each mCONCEPTO_AUX In mCONCEPTOS

                ' And binds tighter than Or here, so a concept counts when it is a perception with
                ' a nonzero total, or when its key is 49 whatever its type or total. Example:
                ' perception exempts 100 and 50 plus concept 49's 30 give EXEN 180.
                If mCONCEPTO_AUX.TipoConcepto.Trim = "P" And Not mCONCEPTO_AUX.Total = 0 Or mCONCEPTO_AUX.Clave.Trim = "49" Then
                    exen = exen + mCONCEPTO_AUX.Exento
                End If

            Next mCONCEPTO_AUX


            mCONCEPTOS("EXEN").Total = exen

        Catch exm As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & exm.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part EXDED and the remainder EXNDE using FactorSubcidio as a
    ''' percentage.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_AUX As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A zero factor skips the split entirely, leaving EXDED and EXNDE with their old
            ' totals.
            If Not gPARAMS02.FactorSubcidio = 0 Then

                Dim PorcentajeSubsidio As Double
                Dim EXDED As Double
                Dim EXNDE As Double

                PorcentajeSubsidio = gPARAMS02.FactorSubcidio / 100

                ' Example: EXEN 1000 with a factor of 40 gives EXDED 400 and EXNDE 600.
                EXDED = mCONCEPTOS_AUX("EXEN").Total * PorcentajeSubsidio
                EXNDE = mCONCEPTOS_AUX("EXEN").Total - EXDED

                mCONCEPTOS_AUX("EXDED").Total = EXDED
                mCONCEPTOS_AUX("EXNDE").Total = EXNDE

            End If


        Catch exm As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & exm.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the taxable totals by regulation: Gravado amounts of concepts with Reglamento 80 go
    ''' to PGR1, 86 to PGR2 and 79 to PGR3; other values are ignored.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO_AUX As CLS_CONCEPTO
            Dim totalA As Double = 0
            Dim totalB As Double = 0
            Dim totalC As Double = 0


            For Each mCONCEPTO_AUX In mCONCEPTOS
                Select Case (mCONCEPTO_AUX.Reglamento)
                    Case 80
                        totalA = totalA + mCONCEPTO_AUX.Gravado

                    Case 86
                        totalB = totalB + mCONCEPTO_AUX.Gravado
                    Case 79
                        totalC = totalC + mCONCEPTO_AUX.Gravado

                End Select
            Next

            ' The three totals are overwritten rather than added to, unlike
            ' fnREGLAMENTO_IMPUESTOS.
            mCONCEPTOS("PGR1").Total = totalA
            mCONCEPTOS("PGR2").Total = totalB
            mCONCEPTOS("PGR3").Total = totalC
        Catch exm As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & exm.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the payroll-tax amount 2%SN and its base B2%N from the perceptions listed in
    ''' Conceptos2pSn, and BIETU from the concepts listed in ConceptosIETU.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO_AUX As CLS_CONCEPTO

            ' The three accumulators are zeroed first, so the results depend only on the current
            ' totals.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mCONCEPTO_AUX In mCONCEPTOS
                ' The key is searched with a trailing comma, so each entry in Conceptos2pSn must
                ' be followed by a comma, including the last one. InStr returns a position, and
                ' any nonzero position counts as true.
                Dim mClave As String = mCONCEPTO_AUX.Clave.Trim & ","
                If InStr(gPARAMS02.Conceptos2pSn, mClave) And mCONCEPTO_AUX.TipoConcepto.Trim = "P" And Not mCONCEPTO_AUX.Total = 0 And mCONCEPTO_AUX.Totaliza Then
                    ' The factor is applied directly with no division by 100, so a total of 1000
                    ' with a factor of 0.02 adds 20 to 2%SN and 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + mCONCEPTO_AUX.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total = mCONCEPTOS("B2%N").Total + mCONCEPTO_AUX.Total
                End If

                ' Only a whole comma-separated entry of ConceptosIETU matches.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO_AUX.Clave.Trim & ",") Then
                    ' BIETU adds the total of every listed concept, with no check on its type or
                    ' whether it totalises.
                    mCONCEPTOS("BIETU").Total = mCONCEPTOS("BIETU").Total + mCONCEPTO_AUX.Total
                End If

            Next mCONCEPTO_AUX

        Catch exm As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & exm.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, and clears the net pay
    ''' field for the payment type.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque payers get CHEQ zeroed; every other payment type gets TOTA zeroed.
            ' TARJ is not touched in either case.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0

            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch exm As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & exm.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a foreign-currency amount captured on 01A into totals for 01A, 61 and 50, deriving 61
    ''' and 50 when they were not captured.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim Cap5 As Double
            Dim Cap6 As Double

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim iMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim bERA0 As Double = mCONCEPTOS("50").Total
                        ' Nothing changes unless at least one of 01A's three captures is nonzero.
                        If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then

                            ' Cap1 is converted with the global exchange rate and Cap3 is taken as
                            ' is. Half of the resulting total becomes Cap5. With only Cap2 set,
                            ' 01A's total is not changed and Cap5 stays 0.
                            If mCONCEPTOS("01A").Cap1 <> 0 Then
                                '01A. DIVISAS EXTRANJERAS (SOLO SE CAPTURA CUANDO ES SUELDO(ERA0)
                                mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio 'DIFICULTAD EN ESTE CONCEPTO
                                Cap5 = mCONCEPTOS("01A").Total / 2
                            ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                                mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                                Cap5 = mCONCEPTOS("01A").Total / 2
                            End If

                            '61. INGLES POR DOLARES
                            '50. SUELDO
                            '65. OTRAS REPERCUCIONES

                            If mCONCEPTOS("61").Cap1 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                            ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                            ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                            Else
                                ' A derived 61 is written back as Cap1, marked captured and
                                ' recorded through InsertIncidencia for the worker, so later runs
                                ' take it as a capture.
                                mCONCEPTOS("61").Total = Cap5 - mCONCEPTOS("65A").Total
                                mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("61").Capturado = True
                                mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If


                            ' A captured Cap1 for 50 is overwritten with itself minus the CHEQ
                            ' total present at call time before it becomes the total.
                            If mCONCEPTOS("50").Cap1 <> 0 Then


                                mCONCEPTOS("50").Cap1 = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                            ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                            Else
                                ' Example: 01A Cap1 1000 at rate 20 gives 20000, so Cap5 is 10000.
                                ' With 65A at 500, 61 becomes 9500, and with CHEQ at 3000, 50
                                ' becomes 6500.
                                mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                        End If
                    End With
                End With
            End With
        Catch exm As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & exm.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO_AUX As CLS_CONCEPTO

            For Each mCONCEPTO_AUX In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO_AUX.Clave.Trim) Then

                End If

            Next mCONCEPTO_AUX

        Catch exm As Exception
            MessageBox.Show("c_IETU() : " & exm.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills each perception whose total is still zero from its first nonzero capture (Cap1, then
    ''' Cap2, then Cap3), if it is captured. It then clears its exempt part and makes it fully
    ''' taxable only for class NORMAL.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mCONCEPTO_AUX As CLS_CONCEPTO

            For Each mCONCEPTO_AUX In mCONCEPTOS
                ' Perceptions that already have a nonzero total are skipped entirely, keeping
                ' their total, exempt and taxable values.
                If mCONCEPTO_AUX.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO_AUX.Total = 0 Then
                    If mCONCEPTO_AUX.Capturado Then
                        If Not mCONCEPTO_AUX.Cap1 = 0 Then
                            mCONCEPTO_AUX.Total = mCONCEPTO_AUX.Cap1
                        ElseIf Not mCONCEPTO_AUX.Cap2 = 0 Then
                            mCONCEPTO_AUX.Total = mCONCEPTO_AUX.Cap2
                        ElseIf Not mCONCEPTO_AUX.Cap3 = 0 Then
                            mCONCEPTO_AUX.Total = mCONCEPTO_AUX.Cap3
                        Else
                            mCONCEPTO_AUX.Total = 0
                        End If
                    End If
                    mCONCEPTO_AUX.Exento = 0
                    ' ClaseCon is compared without trimming or case change, so only the exact text
                    ' NORMAL makes Gravado equal the total.
                    mCONCEPTO_AUX.Gravado = IIf(mCONCEPTO_AUX.ClaseCon = "NORMAL", mCONCEPTO_AUX.Total, 0)
                End If
            Next mCONCEPTO_AUX

        Catch exm As Exception
            MessageBox.Show("fnAplicaPercepciones : " & exm.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one concept's taxable part, total minus exempt, to PGR1, PGR2 or PGR3 by regulation 80,
    ''' 86 or 79. It never resets them, so the caller must start from zeroed totals and pass each
    ''' concept once.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case (mCONCEPTO.Reglamento)
                Case 80
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total = mCONCEPTOS("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch exm As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & exm.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For every deduction, sets the total from its first nonzero capture. If the deduction is not
    ''' captured and balances are applied, the total is computed from the worker's balances instead.
    ''' Exempt and taxable parts are always set to zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCONCEPTO_AUX As CLS_CONCEPTO

            For Each mCONCEPTO_AUX In mCONCEPTOS
                If mCONCEPTO_AUX.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured deduction whose three captures are all zero ends with a total of
                    ' zero, even if it had one before.
                    If mCONCEPTO_AUX.Capturado Then
                        If Not mCONCEPTO_AUX.Cap1 = 0 Then
                            mCONCEPTO_AUX.Total = mCONCEPTO_AUX.Cap1
                        ElseIf Not mCONCEPTO_AUX.Cap2 = 0 Then
                            mCONCEPTO_AUX.Total = mCONCEPTO_AUX.Cap2
                        ElseIf Not mCONCEPTO_AUX.Cap3 = 0 Then
                            mCONCEPTO_AUX.Total = mCONCEPTO_AUX.Cap3
                        Else
                            mCONCEPTO_AUX.Total = 0
                        End If
                    Else
                        ' An uncaptured deduction keeps its existing total unless AplicaSaldos is
                        ' on and the concept manages a balance, in which case
                        ' fnCALCULaSALDoCONCEPTo works from mSALDOS and the operation text.
                        If AplicaSaldos Then
                            If mCONCEPTO_AUX.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO_AUX, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mCONCEPTO_AUX.Exento = 0
                    mCONCEPTO_AUX.Gravado = 0
                End If
            Next mCONCEPTO_AUX

        Catch exm As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & exm.Message)
        End Try
    End Sub

End Class
