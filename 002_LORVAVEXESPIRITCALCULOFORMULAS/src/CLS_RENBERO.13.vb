' Computes one worker's payroll provisions and totals. Each method reads the worker, the period
' and the shared concepts collection, then writes its result into the Total of one or more named
' concepts. Many methods read totals that other methods write (DAUS, DNOM, DPEND, PERC, DEDU,
' EXEN), so the caller must run them in order: PERC and DEDU before the net-pay routines, and EXEN
' before the EXDED/EXNDE split. The aguinaldo and vacation methods look up day counts in
' dbTIPOSINTEGRACION by worker type and seniority. Every method catches its own exception and
' shows it with the method name, which can leave the concepts partly written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets PINFP to 5% of the integrated wage times the payable days. Payable days are the period
    ''' days plus the optional extra day minus the DAUS total, so DAUS must already be filled in.
    ''' Example: integrated wage 500, 15 days, extra day 1 and DAUS 2 give 500 × 14 × 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim ND As Integer
                        ND = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim diaadinsional As Integer
                        diaadinsional = 0
                        ' The extra day applies only when all five tests pass: the initial month
                        ' has 31 days, the category starts with Q, the period is flagged IsMesFin,
                        ' the worker type starts with C and PagoConfianza is set. And does not
                        ' short-circuit, so every term is evaluated even when the first one fails.
                        ' The same test is repeated in AGUI, PVAC and SAR, so change all four
                        ' together.
                        If ND = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            diaadinsional = 1
                        End If
                        Dim MES_TRABAJADOS As Integer
                        MES_TRABAJADOS = mCONCEPTOS.Item("DAUS").Total
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + diaadinsional - MES_TRABAJADOS) * 0.05
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the table's yearly aguinaldo days over the DNOM plus DPEND days at the daily wage,
    ''' without the extra day. Example: 15 table days, DNOM 15, DPEND 0 and a daily wage of 400 give
    ''' 15/365 × 15 × 400 ≈ 246.58.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Completed years at the period end, plus 1, so someone hired in December whose
                ' period ends the next January gets 1.
                Dim ANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim DIAS_AGUINALDO As Integer
                Dim IMPORTE As Double
                Dim ROW As DataRow()
                ' The filter matches the trimmed worker type and the seniority, passed as text,
                ' and only the first matching row is used. With no match IMPORTE keeps its default
                ' 0, so PROAG is still overwritten, with zero.
                ROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                If ROW.Length > 0 Then
                    DIAS_AGUINALDO = ROW(0)("dias_aguinaldo")
                    ' The / operator divides in floating point, so the integer day count is not
                    ' truncated before it is multiplied.
                    IMPORTE = ((DIAS_AGUINALDO / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario)
                End If
                .Item("PROAG").Total = IMPORTE
            End With

        Catch exc As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same table lookup as PROAG, but adds the extra day to DNOM plus DPEND. Example: 15
    ''' table days, 15 worked days plus 1 extra and a daily wage of 400 give 15/365 × 16 × 400 ≈
    ''' 263.01.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim ND As Integer
                        Dim diaadinsional As Integer
                        Dim ANTIGUEDAD As Integer
                        Dim DIAS_AGUINALDO As Integer
                        Dim IMPORTE As Double
                        Dim ROW As DataRow()

                        ND = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        diaadinsional = 0
                        If ND = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            diaadinsional = 1
                        End If

                        ' Seniority is computed the same way as in PROAG, so both methods read the
                        ' same table row.
                        ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                        If ROW.Length > 0 Then
                            DIAS_AGUINALDO = ROW(0)("dias_aguinaldo")
                            IMPORTE = ((DIAS_AGUINALDO / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + diaadinsional) * mTRABAJADOR.SueldoDiario)
                        End If
                        mCONCEPTOS.Item("AGUI").Total = IMPORTE
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the dias_vacaciones column over the worked days plus the extra day, with no premium
    ''' percentage. Example: 12 table days, 15 worked days and a daily wage of 400 give 12/365 × 15
    ''' × 400 ≈ 197.26.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim ND As Integer
                        Dim diaadinsional As Integer
                        Dim DIAS_VACACIONES As Integer
                        Dim IMPORTE As Double
                        Dim ROW As DataRow()
                        Dim ANTIGUEDAD As Integer
                        ND = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        diaadinsional = 0
                        If ND = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            diaadinsional = 1
                        End If

                        ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                        If ROW.Length > 0 Then
                            DIAS_VACACIONES = ROW(0)("dias_vacaciones")
                            IMPORTE = ((DIAS_VACACIONES / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + diaadinsional) * mTRABAJADOR.SueldoDiario)
                        End If
                        mCONCEPTOS.Item("PVAC").Total = IMPORTE
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + exc.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Uses the same completed-years-plus-one seniority as the other provisions.
                Dim ANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim DIAS_VACACIONES As Integer
                Dim PORCENTAJE_PRIMA As Double
                Dim IMPORTE As Double
                Dim ROW As DataRow()
                ROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                If ROW.Length > 0 Then
                    DIAS_VACACIONES = ROW(0)("dias_vacaciones")
                    PORCENTAJE_PRIMA = ROW(0)("porcentaje_prima")
                    ' Applies porcentaje_prima as a percent on top of the prorated vacation
                    ' amount, and adds no extra day. Example: 12 days, 15 worked days, a wage of
                    ' 400 and 25% give 197.26 × 0.25 ≈ 49.32.
                    IMPORTE = ((DIAS_VACACIONES / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (PORCENTAJE_PRIMA / 100)
                End If
                .Item("PROPV").Total = IMPORTE
            End With
        Catch exc As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like PINFP at 2% and writes SAR. With the same inputs (500, 15 days, extra day 1, DAUS
    ''' 2) the result is 500 × 14 × 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim ND As Integer
                        ND = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim diaadinsional As Integer
                        diaadinsional = 0
                        If ND = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            diaadinsional = 1
                        End If
                        Dim MES_TRABAJADOS As Integer
                        Dim SAR As Double
                        MES_TRABAJADOS = mCONCEPTOS.Item("DAUS").Total
                        SAR = mTRABAJADOR.SueldoIntegrado * (.Dias + diaadinsional - MES_TRABAJADOS) * 0.02
                        mCONCEPTOS.Item("SAR").Total = SAR
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + exc.Message)
        End Try
    End Function
    '********************************************************************************************************************
    '*****************************************************  AYDE  ADICION 06/ABRIL/2015
    '********************************************************************************************************************
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim AYDE As Double
                With mTRABAJADOR
                    ' AYDE becomes a fixed 210 only for an active worker of type SAB in company
                    ' 003 and branch 043. In every other case AYDE is not reset, so it keeps
                    ' whatever value it already had.
                    If .Activo Then

                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS.Item("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the P-type concepts that are flagged Totaliza into PERC, and separately sums the P-type
    ''' concepts of class AJUSTE into NOGR.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both totals accumulate inside the loop, so they must start at zero. Without the
            ' reset, a second run would add everything onto the previous result.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            Dim S As CLS_CONCEPTO
            For Each S In mCONCEPTOS
                If S.TipoConcepto.Trim = "P" And S.Totaliza Then
                    With mCONCEPTOS("PERC")
                        .Total = .Total + S.Total
                    End With
                End If

                ' The NOGR test ignores Totaliza, so an AJUSTE percepción counts in NOGR whether
                ' or not it also counts in PERC.
                If S.TipoConcepto.Trim = "P" And S.ClaseCon.Trim = "AJUSTE" Then
                    With mCONCEPTOS("NOGR")
                        .Total = .Total + S.Total
                    End With
                End If
            Next
        Catch exc As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accumulates every D-type concept flagged Totaliza into DEDU, after resetting DEDU so that
    ''' repeated runs do not add up.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            Dim S As CLS_CONCEPTO
            For Each S In mCONCEPTOS
                If S.TipoConcepto.Trim = "D" And S.Totaliza Then
                    With mCONCEPTOS("DEDU")
                        .Total = .Total + S.Total
                    End With
                End If
            Next
        Catch exc As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes the net pay (PERC minus DEDU) into exactly one of TARJ, CHEQ or TOTA, chosen by the
    ''' pay type. Both totals must already be computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim D As Double
                D = .Item("PERC").Total - .Item("DEDU").Total

                ' Clearing all three first means a change of pay type leaves no stale amount
                ' behind. A pay type that matches none of the three leaves all of them at zero.
                ' The UCase comparison ignores letter case.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = D
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = D
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = D
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, but first records the net amount through
    ''' CLS_CONCEPTO.CreaSobreGiro and sets SGIRO.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim D As Double
                        D = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                        Dim err As Integer
                        Dim ss_giro As Double
                        ' When DEDU is zero the CreaSobreGiro call is skipped and SGIRO is left
                        ' untouched. Otherwise the call runs whatever the sign of the net, passing
                        ' the worker key, the current sequence, the net and the period key.
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            err = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, D, mPERIODO.Clave.Trim)

                            ' SGIRO holds the shortfall as a positive number. Example: PERC 1000
                            ' and DEDU 1200 give D = -200, so SGIRO is 200, and the routed pay
                            ' concept still receives -200.
                            If D < 0 Then
                                ss_giro = D * -1
                                mCONCEPTOS.Item("SGIRO").Total = ss_giro
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If

                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0

                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = D
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = D
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = D
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for card or cheque pay: CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and REDO.
    ''' For other pay types CHEQ1 is not reset.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch exc As Exception
            MessageBox.Show("c_CHEQ1_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for cash pay is TOTA set to PERC minus DEDU. Any other pay type leaves TOTA as it was.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch exc As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + exc.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)



        Try
            Dim EXEN As Double
            EXEN = 0
            Dim S As CLS_CONCEPTO
            For Each S In mCONCEPTOS
                ' And binds tighter than Or, so a concept counts when it is a nonzero P-type, or
                ' when its key is 49 whatever its type and total. Example: a D-type concept 49
                ' with total 0 still adds its Exento.
                If S.TipoConcepto.Trim = "P" And S.Total <> 0 Or S.Clave.Trim = "49" Then
                    EXEN = EXEN + S.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = EXEN
        Catch exc As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percent. Example: a factor of 30 and EXEN 1000 give
    ''' EXDED 300 and EXNDE 700. EXEN must be computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A zero factor exits before any write, so EXDED and EXNDE keep their previous
                ' values.
                If gPARAMS02.FactorSubcidio = 0 Then Exit Function
                Dim factor As Double
                factor = gPARAMS02.FactorSubcidio / 100
                Dim ded, db As Double

                ded = .Item("EXEN").Total * factor
                db = .Item("EXEN").Total - ded

                .Item("EXDED").Total = ded  'EXCENTO DEDUCIBLE
                .Item("EXNDE").Total = db  'EXENTO  NO DEDUCIBLE
            End With
        Catch exc As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups the Gravado amounts of all concepts by Reglamento: 80 goes to PGR1, 86 to PGR2 and 79
    ''' to PGR3. Other values are ignored. The totals are assigned rather than added, so no reset is
    ''' needed.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PGR1, PGR2, PGR3 As Double

            PGR1 = 0
            PGR2 = 0
            PGR3 = 0

            Dim I As CLS_CONCEPTO
            For Each I In mCONCEPTOS
                Select Case I.Reglamento
                    Case 80
                        PGR1 = PGR1 + I.Gravado
                    Case 86
                        PGR2 = PGR2 + I.Gravado
                    Case 79
                        PGR3 = PGR3 + I.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = PGR1
            mCONCEPTOS("PGR2").Total = PGR2
            mCONCEPTOS("PGR3").Total = PGR3
        Catch exc As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds three totals from the parameter lists. B2%N is the base of the matching concepts,
    ''' 2%SN is that base multiplied by _2PorcientoSobreNomina, and BIETU is the sum of every
    ''' concept on the IETU list.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            Dim S As CLS_CONCEPTO
            ' Spaces are removed and commas are added at both ends, so the list "A1, B2" becomes
            ' ",A1,B2,". The key B2 is searched for as ",B2," and matches, while the key B does
            ' not. InStr returns a position or 0, and And keeps that value nonzero only when every
            ' other condition also holds.
            For Each S In mCONCEPTOS
                ' The key must equal a whole entry of the comma-separated list held in
                ' Conceptos2pSn.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & S.Clave.Trim & ",") And S.TipoConcepto.Trim = "P" And S.Total <> 0 And S.Totaliza Then
                    ' The multiplier from gPARAMS02 is applied exactly as stored, with no division
                    ' by 100, unlike FactorSubcidio.
                    With mCONCEPTOS("2%SN")
                        .Total = .Total + (S.Total * gPARAMS02._2PorcientoSobreNomina)
                    End With

                    With mCONCEPTOS("B2%N")
                        .Total = .Total + S.Total
                    End With
                End If
                ' The IETU base also matches whole entries only. It applies no type, nonzero or
                ' Totaliza filter.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & S.Clave.Trim & ",") Then
                    ' Because the IETU test has no type filter, listed deduction and zero-total
                    ' concepts are added to BIETU as well.
                    With mCONCEPTOS("BIETU")
                        .Total = .Total + S.Total
                    End With
                End If
            Next
        Catch exc As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + exc.Message)
        End Try
    End Function
End Class
