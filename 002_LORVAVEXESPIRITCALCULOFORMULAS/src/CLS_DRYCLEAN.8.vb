' Computes a set of payroll deductions by reading and writing entries of a concept collection
' keyed by short codes such as "PGR1", "51" or "52". Most methods follow one pattern: a manual
' capture (the first non-zero of Cap1, Cap2, Cap3) replaces the Total, and otherwise the Total is
' derived from other concepts, worker and period data, tax tables or balance records. The methods
' share state only through the collections passed in, so the caller's order matters: d_53A and
' d_53B add to "PGR1", which d_51_ISPT_SA_ reads, and d_51x_REGLAMENTO_86_ clears totals that
' d_51_ISPT_SA_ writes. None of the functions assigns a return value; every result lives in the
' concept totals, and an exception is shown in a message box, keeping whatever totals were written
' before it.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Imports ESP = LORVAVEX.ESPIRIT
Imports CON = LORVAVEX.ESPIRIT.CONSTANTES
Imports GLO = LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CPT = LORVAVEX.ESPIRIT.OTROS

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO


#Region "PROCEDIMIENTOS"
    ''' <summary>
    ''' Projects the period's "PGR1" amount to a monthly figure, prices it against three tax tables,
    ''' scales each result back to the period's days, and nets tax against subsidy and credit into
    ''' "51" (positive) or "51A" (zero or negative).
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        Dim ISPT_MENSUAL As Double

        Dim GRAVADO As Double
        Dim DIASP As Double
        Dim IMPUESTO As Double
        Dim LIMITE_INFERIOR As Double
        Dim CUOTA_FIJA As Double
        Dim EXCEDENTE As Double
        Dim PORC_EXCEDENTE As Double
        Dim SUBSIDIO_MENSUAL As Double
        Dim SUBSIDIO As Double
        Dim CREDITO As Double
        Dim ISPT_NETO As Double
        Dim DIASPROYECTADO As Double

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            DIASPROYECTADO = gPARAMS02.DiasProyecta
            ' Whatever gPARAMS02.DiasProyecta holds, the projection below always uses 30.4166 as
            ' the monthly day count.
            DIASPROYECTADO = 30.4166

            ' Period days are "DNOM" plus "DPEND". A zero sum makes the Double divisions below
            ' give infinity or NaN instead of raising an error. Example: "PGR1" 5000 over 15 days
            ' projects to 5000 / 15 * 30.4166 = 10138.87.
            DIASP = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total
            GRAVADO = CONCEPTOS.Item("PGR1").Total / DIASP * DIASPROYECTADO
            ' Captures on "PGR1" are applied whether or not Capturado is set, with Cap1 winning
            ' over Cap2 over Cap3. The overwritten "PGR1" Total stays in the collection for any
            ' later method that reads it.
            If CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                GRAVADO = CONCEPTOS.Item("PGR1").Total / DIASP * DIASPROYECTADO
            ElseIf CONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap2
                GRAVADO = CONCEPTOS.Item("PGR1").Total / DIASP * DIASPROYECTADO
            ElseIf CONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap3
                GRAVADO = CONCEPTOS.Item("PGR1").Total / DIASP * DIASPROYECTADO
            End If


            ' The projected monthly amount selects one row from each table: 113 supplies the tax
            ' bracket, 114 the subsidy bracket and 115 a fixed credit amount.
            Dim dtItem113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVADO)
            Dim dtItem114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVADO)
            Dim dtItem115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVADO)

            LIMITE_INFERIOR = dtItem113.LimiteInferior
            CUOTA_FIJA = dtItem113.CuotaFija
            PORC_EXCEDENTE = dtItem113.Excedente / 100
            ' Tax is the amount over the bracket's lower limit times its percentage plus the fixed
            ' fee. Example: 10138.87 with limit 10000, 20 percent and fee 1000 gives 138.87 * 0.2
            ' + 1000 = 1027.77.
            IMPUESTO = (GRAVADO - LIMITE_INFERIOR) * PORC_EXCEDENTE + CUOTA_FIJA

            ' The monthly tax is brought back to the period: 1027.77 / 30.4166 * 15 = 506.85. A
            ' captured value replaces it only when Capturado is set.
            CONCEPTOS.Item("IMP1").Total = IMPUESTO / DIASPROYECTADO * DIASP
            If CONCEPTOS.Item("IMP1").Capturado Then
                If CONCEPTOS.Item("IMP1").Cap1 <> 0 Then CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1 Else If CONCEPTOS.Item("IMP1").Cap2 <> 0 Then CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap2 Else If CONCEPTOS.Item("IMP1").Cap3 <> 0 Then CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap3
            End If

            LIMITE_INFERIOR = dtItem114.LimiteInferior
            CUOTA_FIJA = dtItem114.CuotaFija
            EXCEDENTE = dtItem114.Excedente
            ' PORC_EXCEDENTE still holds the table-113 rate here; the table-114 row contributes
            ' its own limit, fee and excess percentage, and the sum is multiplied by
            ' gPARAMS02.FactorSubcidio.
            SUBSIDIO_MENSUAL = ((GRAVADO - LIMITE_INFERIOR) * PORC_EXCEDENTE * (EXCEDENTE / 100) + CUOTA_FIJA) * gPARAMS02.FactorSubcidio
            CONCEPTOS.Item("SUBS").Total = SUBSIDIO_MENSUAL / DIASPROYECTADO * DIASP
            ' "SUBN" receives the share taken away by the factor, prorated like "SUBS". Example: a
            ' monthly subsidy of 200 with factor 0.9 leaves "SUBS" on 180 and "SUBN" on 20, both
            ' scaled by DIASP / 30.4166.
            CONCEPTOS.Item("SUBN").Total = ((GRAVADO - LIMITE_INFERIOR) * PORC_EXCEDENTE * (EXCEDENTE / 100) + CUOTA_FIJA - SUBSIDIO_MENSUAL) / DIASPROYECTADO * DIASP


            CREDITO = dtItem115.CuotaFija
            ' The table-115 fixed amount is prorated to the period, and any non-zero capture
            ' replaces it, with no Capturado check.
            CONCEPTOS.Item("CRED").Total = CREDITO / DIASPROYECTADO * DIASP
            If CONCEPTOS.Item("CRED").Cap1 <> 0 Then
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
            ElseIf CONCEPTOS.Item("CRED").Cap2 <> 0 Then
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap2
            ElseIf CONCEPTOS.Item("CRED").Cap3 <> 0 Then
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap3
            End If

            ' Net uses the totals as they stand after the capture overrides above, so a captured
            ' "IMP1" or "CRED" changes the split below.
            ISPT_NETO = CONCEPTOS.Item("IMP1").Total - (CONCEPTOS.Item("SUBS").Total + CONCEPTOS.Item("CRED").Total)

            ' Only one of the two concepts carries the net. Example: IMP1 506.85, SUBS 100 and
            ' CRED 450 give -43.15, so "51" is 0 and "51A" holds -43.15 as a negative amount.
            If ISPT_NETO > 0 Then
                CONCEPTOS.Item("51").Total = ISPT_NETO
                CONCEPTOS.Item("51A").Total = 0
            Else
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("51A").Total = ISPT_NETO
            End If

            'correccion 11/02/2015
            If CONCEPTOS.Item("51").Capturado Then
                ' "51" honours captures only when Capturado is set, while "51A" below takes any
                ' non-zero capture regardless of the flag.
                If CONCEPTOS.Item("51").Cap1 <> 0 Then CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1 Else If CONCEPTOS.Item("51").Cap2 <> 0 Then CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2 Else If CONCEPTOS.Item("51").Cap3 <> 0 Then CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
            End If

            If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
            ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
            ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
            End If
            'fin correccion

        Catch ex As Exception
            ' The message carries the worker's trimmed Clave so the failing worker can be
            ' identified.
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Builds "51B" from the extra tax caused by concepts "30" and "21" when their Reglamento is
    ''' 86. Each taxable excess is spread over a 30-day base, the tax is recomputed on the raised
    ''' base, and the marginal rate found is applied to the whole excess.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SUELDO_IMSS_NORMAL As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIASP As Integer
        Dim SUELDO_IMSS_AJUSTADO As Double
        Dim DIAS_AGUINALDO_DEL As Double
        Dim DIAS_VACACIONES_DEL As Double
        Dim ISPT_AGUINALDO_IMSS As Double
        Dim ISPT_VACACIONES_IMSS As Double
        Dim AGUINALDO_IMSS_MENSUAL As Double
        Dim ISPT_IMSS_NORMAL As Double
        Dim VACACIONES_IMSS_MENSUAL As Double


        Dim DIAS_AGUINALDO_NORMAL As Double
        Dim DIAS_VACACIONES_NORMAL As Double
        Dim AGUINALDO_NORMAL As Double
        Dim VACACIONES_NORMAL As Double
        Dim DIFERENCIA_94 As Double
        Dim TASA_94 As Double
        Dim ISPT_AJUSTADO_94 As Double

        Dim IMPUESTOS_115_NORMAL As New CLS_IMPUESTOS
        Dim IMPUESTOS_115_IMSS As New CLS_IMPUESTOS
        Dim IMPUESTOS_115_VACACIONES As New CLS_IMPUESTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ' The base month here is always 30 days, unlike d_51xx_REGLAMENTO_79_, which uses the
            ' calendar month.
            DIASP = 30

            SUELDO_IMSS_NORMAL = mTRABAJADOR.SueldoDiario * DIASP
            ' Baseline tax on the unraised 30-day salary; both adjustments below are measured
            ' against this ISPT value.
            IMPUESTOS_115_NORMAL.CalculoReglamento113_(SUELDO_IMSS_NORMAL)

            'días de aguinaldo y vacaciones del periodo. 
            If CONCEPTOS.Item("30").Reglamento = 86 Then
                ' Precedence for the "30" part: a captured "51B" gives its Cap1; otherwise a
                ' captured "51D" whose Cap3 is 1 gives its Cap1; only when neither is captured is
                ' the value calculated.
                If CONCEPTOS.Item("51B").Capturado Then
                    ISPT_AGUINALDO_IMSS = CONCEPTOS.Item("51B").Cap1
                ElseIf CONCEPTOS.Item("51D").Capturado Then
                    If CONCEPTOS.Item("51D").Cap3 = 1 Then
                        ISPT_AGUINALDO_IMSS = CONCEPTOS.Item("51D").Cap1
                    End If
                Else
                    ' The taxable excess is "30" less its exempt part "EX30", prorated per day of
                    ' the year to the 30-day base. Example: 3650 becomes 3650 / 365 * 30 = 300
                    ' added to the monthly salary.
                    DIFERENCIA_94 = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("EX30").Total
                    DIAS_AGUINALDO_DEL = DIFERENCIA_94 / 365 * DIASP

                    SUELDO_IMSS_AJUSTADO = SUELDO_IMSS_NORMAL + DIAS_AGUINALDO_DEL

                    'ISPT AJUSTADO
                    IMPUESTOS_115_IMSS.CalculoReglamento113_(SUELDO_IMSS_AJUSTADO)

                    'DIFERENCIA NETA
                    TASA_94 = IMPUESTOS_115_IMSS.ISPT - IMPUESTOS_115_NORMAL.ISPT

                    If DIAS_AGUINALDO_DEL <> 0 Then
                        ' Extra tax per unit of added income, applied to the whole excess.
                        ' Example: 60 more tax on the 300 added gives 0.2, and 3650 * 0.2 = 730. A
                        ' zero added amount skips the division and yields 0.
                        TASA_94 = TASA_94 / DIAS_AGUINALDO_DEL

                        ISPT_AGUINALDO_IMSS = DIFERENCIA_94 * TASA_94
                    Else
                        ISPT_AGUINALDO_IMSS = 0
                    End If
                End If
            Else
                ISPT_AGUINALDO_IMSS = 0
            End If

            ' Same method for "21" against "EX21", without any capture shortcut.
            If CONCEPTOS.Item("21").Reglamento = 86 Then
                DIFERENCIA_94 = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("EX21").Total
                DIAS_VACACIONES_DEL = DIFERENCIA_94 / 365 * DIASP

                SUELDO_IMSS_AJUSTADO = SUELDO_IMSS_NORMAL + DIAS_VACACIONES_DEL

                'ISPT AJUSTADO
                IMPUESTOS_115_VACACIONES.CalculoReglamento113_(SUELDO_IMSS_AJUSTADO)

                'DIFERENCIA NETA
                TASA_94 = IMPUESTOS_115_VACACIONES.ISPT - IMPUESTOS_115_NORMAL.ISPT

                If DIAS_VACACIONES_DEL <> 0 Then
                    TASA_94 = TASA_94 / DIAS_VACACIONES_DEL
                    ISPT_VACACIONES_IMSS = DIFERENCIA_94 * TASA_94
                Else
                    ISPT_VACACIONES_IMSS = 0
                End If
            Else
                ISPT_VACACIONES_IMSS = 0
            End If

            ' "51B" is always overwritten with the sum, so a "51B" capture survives only through
            ' the first branch above.
            CONCEPTOS.Item("51B").Total = ISPT_AGUINALDO_IMSS + ISPT_VACACIONES_IMSS

            ' In periods flagged IsEspecial but not IsEspecial2, the regular tax results are
            ' cleared, so anything d_51_ISPT_SA_ wrote before this call is lost.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then

                CONCEPTOS.Item("51A").Total = 0
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("IMP1").Total = 0
                CONCEPTOS.Item("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets "51C" either from a capture or from an effective tax rate: tax on daily salary times
    ''' the calendar days of the month applied to the period's "PGR3" amount.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        'Declaro mis variables locales
        Dim DIASP As Integer
        Dim GRAVADOISPT As Double
        Dim GRAVADOPGR3 As Double
        Dim TASAISPT As Double = 0
        Dim ISPTNOMINA As Double
        Dim IMPUESTOS_115_NORMAL As New CLS_IMPUESTOS
        Dim CONCEPTO51C As CLS_CONCEPTO

        Try
            'Cargo un ayudante para el concepto 51C
            CONCEPTO51C = mCONCEPTOS.Item("51C")
            ' A captured "51C" with all three caps at zero ends with Total 0, not the calculated
            ' amount.
            If CONCEPTO51C.Capturado Then
                If CONCEPTO51C.Cap1 <> 0 Then
                    CONCEPTO51C.Total = CONCEPTO51C.Cap1
                ElseIf CONCEPTO51C.Cap2 <> 0 Then
                    CONCEPTO51C.Total = CONCEPTO51C.Cap2
                ElseIf CONCEPTO51C.Cap3 <> 0 Then
                    CONCEPTO51C.Total = CONCEPTO51C.Cap3
                Else
                    CONCEPTO51C.Total = 0
                End If
            Else
                'Obtengo los días del periodo
                DIASP = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                'Multiplico el sueldo diario por los días del período
                GRAVADOISPT = mTRABAJADOR.SueldoDiario * DIASP

                'PASO 1: CALCULO ISPT a 30 dias ***

                'Hago el cálculo del ISPT
                IMPUESTOS_115_NORMAL.CalculoReglamento113_(GRAVADOISPT)

                'PASO 2 : OBTENER TASA PERIODO ***

                'Calculo la tasa de impuesto 
                TASAISPT = IMPUESTOS_115_NORMAL.ISPT / GRAVADOISPT

                'PASO 3 : MULTIPLICAR TASA POR GRAVADO ***************

                'Obtengo el valor del gravado en el periodo
                GRAVADOPGR3 = mCONCEPTOS.Item("PGR3").Total

                'Multiplico el gravado por la tasa
                ISPTNOMINA = GRAVADOPGR3 * TASAISPT


                'Asigno el resultado al 51C
                CONCEPTO51C.Total = ISPTNOMINA
            End If


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Reads the "51D" capture: with Cap3 at 0 the Total is Cap1; any other Cap3 sets Total to 0.01
    ''' and leaves the amount in Cap1, where d_51x_REGLAMENTO_86_ reads it when Cap3 is 1. An
    ''' uncaptured "51D" is left unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try ' Cargo la captura
            Dim Concepto51D As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If Concepto51D.Capturado Then
                If Concepto51D.Cap3 = 0 Then
                    Concepto51D.Total = Concepto51D.Cap1
                Else
                    Concepto51D.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies a non-zero "51B" cap with no Capturado check; run after d_51x_REGLAMENTO_86_, it
    ''' replaces that computed total.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("51B").Cap1 <> 0 Then
                CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap1
            ElseIf CONCEPTOS.Item("51B").Cap2 <> 0 Then
                CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap2
            ElseIf CONCEPTOS.Item("51B").Cap3 <> 0 Then
                CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets "51C" from a capture or from outstanding balance records. Each balance contributes its
    ''' installment, or only what is left when that is smaller.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' Totals are added to, not replaced, so any amount already in "51C" is kept. A
                ' Nothing collection leaves the concept untouched.
                If Not mSALDOS Is Nothing Then
                    For Each ESaldos As CLS_SALDOS In mSALDOS
                        If ESaldos.ClaveConcepto = "51C" Then
                            ' Example: Saldo 500 and Descuento 200 add 200 and leave Saldo 300;
                            ' Saldo 150 and Descuento 200 add 150 and leave Saldo 0. With several
                            ' matching records the Totals accumulate while Saldo reflects the last
                            ' one.
                            Dim dSaldoActual As Double = ESaldos.Saldo - ESaldos.Descuento
                            With mCONCEPTOS.Item("51C")
                                .Total += IIf(dSaldoActual > 0, ESaldos.Descuento, ESaldos.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(dSaldoActual > 0, dSaldoActual, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            ' A non-zero Cap1 on "51E" becomes its Total; when Cap1 is zero the Total changes only
            ' if the conditions on the next line assign it.
            If CONCEPTOS.Item("51E").Cap1 <> 0 Then
                CONCEPTOS.Item("51E").Total = CONCEPTOS.Item("51E").Cap1
            Else
                If CONCEPTOS.Item("56C").Cap2 <> 0 Then CONCEPTOS.Item("51E").Total = CONCEPTOS.Item("51E").Cap2 Else If CONCEPTOS.Item("56C").Cap3 <> 0 Then CONCEPTOS.Item("51E").Total = CONCEPTOS.Item("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the "52" contribution as the sum of five parts. Each part multiplies a salary base
    ''' by a percentage rate from the newest row of dbPORCIMSS and by a day count built from the
    ''' period's day concepts. Captured or minimum-wage workers exit early.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim DIFERENCIA_FALTAS As Double
        Dim DIFERENCIA_PREMIO As Double
        Dim DIFERENCIA_AGUINALDO As Double
        Dim IMSS_AGUINALDO As Double
        Dim DIAS_AG As Double
        Dim DIAS_AGP As Double
        Dim SUELDO_INT_IMSS As Double
        Dim FECHA_PRIMA_FALTAS As Double
        Dim FECHA_PRIMA_RIESGO As Double
        Dim DIAS_FALTAS_DEL As Double
        Dim PRIMA_PATRONAL As Double
        Dim PERIODO As CLS_PERIODO
        Dim INFONAVIT_PREMIO As Double
        Dim POS_INFONAVIT_PREMIO As Double
        Dim POS_FONACOT_PREMIO As Double
        Dim NEG_INFONAVIT_PREMIO As Double
        Dim NEG_FONACOT_PREMIO As Double
        Dim POS_FONACOT As Double
        Dim POS_INFONAVIT As Double
        Dim NEG_INFONAVIT As Double
        Dim NEG_FONACOT As Double
        Dim FECHA_PATRONAL As Double
        Dim DIAS_AGD As Double
        Dim JUBILADO As Double
        Dim PRIMA_VACACIONAL As Double
        Dim FECHA_INFONAVIT_PREMIO As Double
        Dim VACACIONES As Double
        Dim DIAS_PRIMA_VACACIONAL_DEL As Double
        Dim SUELDO_VACACIONES As Double
        Dim FECHA_INFONAVIT As Double
        Dim TRABAJADOR As CLS_TRABAJADORc

        Dim EIMSS As CLS_CONCEPTO

        Dim DIAS_CUOTA_EXCEDENTE As Double
        Dim DIAS_PRESTACIONES_DINERO As Double
        Dim DIAS_GASTOS_MEDICOS As Double
        Dim DIAS_INVALIDEZ_VIDA As Double
        Dim DIAS_CESANTIA_VEJEZ As Double


        Dim SALARIOMINIMO As Double
        Dim SALARIO_MINIMO_GENERAL As Double
        Dim DIASAGUINALDO As Double
        Dim PERCEPCION_FIJA_BASE As Double
        Dim DFac1 As Double
        Dim Dfac2 As Double

        Dim dsTablas As DataSet

        Dim RetFecha As System.Data.DataRow()
        Dim RetVal As System.Data.DataRow
        Dim dblCC As Double
        Dim dblPF As Double
        Dim dblII As Double
        Dim dblCV As Double
        Dim diasDelAgui As Double

        Dim dblImss As Double

        Dim dblDVIG As Double
        Dim dblDVAC As Double
        Dim dblDPEND As Double
        Dim dblDIASC As Double
        Dim dblSEPD As Double
        Dim dblSeptimos As Double
        Dim dblFalt As Double

        Dim pcfda As Double


        'Empezamos la función de IMSS


        Dim strTablas As String
        Dim dblPagoRetFonac As Double
        Dim dblPagoRetInfo As Double
        Dim dblndcvirg As Double
        Dim dblvj As Double
        Dim dblAF As Double
        Dim ndcvst As Integer
        Dim nivst As Integer
        Dim intDiasAgui As Double
        Dim dblImssTot As Double

        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES

            ' The general minimum wage is both the exemption threshold checked below and the unit
            ' for the caps derived from cvst and ivst.
            SALARIO_MINIMO_GENERAL = gPARAMS02.SalarioMinimoDf
            SALARIOMINIMO = MOD_FUNCIONES.GetSalarioMinimo_(TRABAJADOR, PERIODO)

            VACACIONES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            DIFERENCIA_FALTAS = ANUALES.Item("DAUS").AcumuladoMensual - ANUALES.Item("DIASP").AcumuladoMensual
            DIFERENCIA_FALTAS -= ANUALES.Item("DINCAP").AcumuladoMensual + ANUALES.Item("DIASM").AcumuladoMensual + ANUALES.Item("DIAST").AcumuladoMensual
            If DIAS_AG >= 7 Then
                DIFERENCIA_FALTAS -= 7
            Else
                DIFERENCIA_FALTAS = 0
            End If
            ' Day adjustment from this period's concepts: "DAUS" less "DIASP" less the three
            ' leave-type day counts "DINCAP", "DIASM" and "DIAST".
            DIFERENCIA_PREMIO = CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DIASP").Total
            DIFERENCIA_PREMIO -= CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total
            DIAS_AGP = DIFERENCIA_FALTAS + DIFERENCIA_PREMIO
            DIAS_AGP = IIf(DIAS_AGP < 0, 0, DIAS_AGP)
            ' Base days: the day concepts added, with "DIASP" subtracted. Example: "DVIG" 15 with
            ' the others at 0 gives 15.
            PERCEPCION_FIJA_BASE = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("SEPD").Total + _
            CONCEPTOS.Item("DFXV").Total - CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DPXP").Total
            DIASAGUINALDO = 0
            ' DIASAGUINALDO becomes 1 only when the month has 31 days, the category starts with
            ' "Q", the period is month end, the worker type starts with "C", and PagoConfianza is
            ' set.
            If VACACIONES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DIASAGUINALDO = 1
            End If

            EIMSS = mCONCEPTOS.Item("52")
            ' The first three day counts add the adjustment; the last two use the base alone. Each
            ' subtracts the leave-type days. Example: base 15, DAUS 2, DINCAP 1 give an adjustment
            ' of 1, so 15 + 1 - 1 = 15 for the first three and 14 for the last two.
            DIAS_CUOTA_EXCEDENTE = PERCEPCION_FIJA_BASE + DIFERENCIA_PREMIO - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
            DIAS_PRESTACIONES_DINERO = PERCEPCION_FIJA_BASE + DIFERENCIA_PREMIO - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
            DIAS_GASTOS_MEDICOS = PERCEPCION_FIJA_BASE + DIFERENCIA_PREMIO - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
            DIAS_INVALIDEZ_VIDA = PERCEPCION_FIJA_BASE - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
            DIAS_CESANTIA_VEJEZ = PERCEPCION_FIJA_BASE - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)

            ' A capture takes Cap1 even when it is zero. Both early exits leave "52A" unchanged,
            ' unlike the normal path.
            If EIMSS.Capturado Then
                EIMSS.Total = EIMSS.Cap1
                Exit Function
            ElseIf TRABAJADOR.SueldoDiario <= SALARIO_MINIMO_GENERAL Then
                CONCEPTOS.Item("52").Total = 0
                Exit Function
            End If

            PRIMA_VACACIONAL = (CONCEPTOS.Item("DVAC").Total * CONCEPTOS.Item("21").Total + CONCEPTOS.Item("30").Total) / 365
            VACACIONES = (CONCEPTOS.Item("10").Total + CONCEPTOS.Item("19").Total + CONCEPTOS.Item("18").Total + CONCEPTOS.Item("17").Total + CONCEPTOS.Item("45").Total) / PERCEPCION_FIJA_BASE
            SUELDO_INT_IMSS = TRABAJADOR.SueldoIntegrado
            ' The filter compares FECHA with Now converted to text, and sorting descending makes
            ' row 0 the latest rate row on or before that moment. With no row every rate stays 0,
            ' so every part is 0. DBNull columns also read as 0.
            RetFecha = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If RetFecha.Length > 0 Then
                RetVal = RetFecha(0)
                FECHA_PRIMA_FALTAS = IIf(Not IsDBNull(RetVal.Item("cpt")), RetVal.Item("cpt"), 0)
                FECHA_PATRONAL = IIf(Not IsDBNull(RetVal.Item("pdt")), RetVal.Item("pdt"), 0)
                FECHA_INFONAVIT_PREMIO = IIf(Not IsDBNull(RetVal.Item("crpt")), RetVal.Item("crpt"), 0)
                FECHA_INFONAVIT = IIf(Not IsDBNull(RetVal.Item("ivt")), RetVal.Item("ivt"), 0)
                FECHA_PRIMA_RIESGO = IIf(Not IsDBNull(RetVal.Item("cvt")), RetVal.Item("cvt"), 0)
                ndcvst = IIf(Not IsDBNull(RetVal.Item("cvst")), RetVal.Item("cvst"), 0)
                nivst = IIf(Not IsDBNull(RetVal.Item("ivst")), RetVal.Item("ivst"), 0)
            End If
            DIFERENCIA_FALTAS = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("SEPD").Total + _
            DIASAGUINALDO + CONCEPTOS.Item("DFXV").Total + CONCEPTOS.Item("DPXP").Total
            DIFERENCIA_PREMIO = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total
            If PERIODO.Categoria = "QUINCENAL" And DIFERENCIA_PREMIO >= 15 Then DIFERENCIA_FALTAS -= DIASAGUINALDO
            DIFERENCIA_AGUINALDO = CONCEPTOS.Item("DAUS").Total - DIFERENCIA_PREMIO
            DIFERENCIA_FALTAS = IIf(DIFERENCIA_FALTAS <= 0, 0, DIFERENCIA_FALTAS)
            DIFERENCIA_PREMIO = IIf(DIFERENCIA_PREMIO <= 0, 0, DIFERENCIA_PREMIO)
            DIFERENCIA_AGUINALDO = IIf(DIFERENCIA_AGUINALDO <= 0, 0, DIFERENCIA_AGUINALDO)

            '############# MOVER ###########
            If DIAS_AGP > 7 Then
            End If
            '############# MOVER ###########

            If DIFERENCIA_FALTAS < DIFERENCIA_PREMIO + DIFERENCIA_AGUINALDO Then
                DIFERENCIA_PREMIO = 0
            End If

            ' Only salary above three minimum wages counts here, and a negative result is floored
            ' at 0. Example: integrated 500 and minimum 100 leave 200; at 0.4 percent over 15 days
            ' this gives 200 * 0.004 * 15 = 12.
            dblImss = (SUELDO_INT_IMSS - SALARIO_MINIMO_GENERAL * 3) * (FECHA_PRIMA_FALTAS / 100) * DIAS_CUOTA_EXCEDENTE
            If dblImss < 0 Then dblImss = 0

            ' These two parts use the full integrated salary with no cap.
            dblImssTot = SUELDO_INT_IMSS * (FECHA_PATRONAL / 100) * DIAS_PRESTACIONES_DINERO
            dblPagoRetInfo = SUELDO_INT_IMSS * (FECHA_INFONAVIT_PREMIO / 100) * DIAS_GASTOS_MEDICOS
            ' The salary base is capped at ivst minimum wages. Example: ivst 25 and minimum 100
            ' cap the base at 2500, so any integrated salary of 2500 or more uses 2500.
            If TRABAJADOR.SueldoIntegrado >= (nivst * SALARIO_MINIMO_GENERAL) Then
                dblPagoRetFonac = (SALARIO_MINIMO_GENERAL * nivst) * (FECHA_INFONAVIT / 100) * DIAS_INVALIDEZ_VIDA
            Else
                dblPagoRetFonac = (TRABAJADOR.SueldoIntegrado * (FECHA_INFONAVIT / 100)) * DIAS_INVALIDEZ_VIDA
            End If
            ' Same cap for the next part, using cvst minimum wages and the cvt rate.
            If TRABAJADOR.SueldoIntegrado >= (ndcvst * SALARIO_MINIMO_GENERAL) Then
                dblCV = (SALARIO_MINIMO_GENERAL * ndcvst) * (FECHA_PRIMA_RIESGO / 100) * DIAS_CESANTIA_VEJEZ
            Else
                dblCV = (TRABAJADOR.SueldoIntegrado * (FECHA_PRIMA_RIESGO / 100)) * DIAS_CESANTIA_VEJEZ
            End If

            If dblImss < 0 Then
                dblImss = 0
            End If
            ' correccion 18/12/2017
            CONCEPTOS.Item("52").Total = dblImss + dblImssTot + dblPagoRetInfo + dblPagoRetFonac + dblCV
            ' "52" has just received the sum of the five parts; "52A" is cleared on this path
            ' only.
            CONCEPTOS.Item("52A").Total = 0
            'Fin correccion
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Links "53" and "45": a capture writes Cap1 into both, otherwise "53" copies whatever "45"
    ''' already holds, so "45" must be computed before this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim VALE_DESPENSA As Double
        Dim VALE_DESPENSA_ALT As Double
        Dim PERIODO As CLS_PERIODO

        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("53").Capturado Then
                VALE_DESPENSA = CONCEPTOS.Item("53").Cap1
                CONCEPTOS.Item("53").Total = VALE_DESPENSA
                CONCEPTOS.Item("45").Total = CONCEPTOS.Item("53").Cap1
            Else
                CONCEPTOS.Item("53").Total = CONCEPTOS.Item("45").Total
            End If


        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies a "53A" capture into its Total, then adds that Total to "PGR1" and marks it fully
    ''' taxable (Exento 0, Gravado equal to Total).
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES

            If CONCEPTOS.Item("53A").Capturado Then
                CONCEPTOS.Item("53A").Total = CONCEPTOS.Item("53A").Cap1
            End If

            ' The addition repeats on every call, so running this twice in one calculation counts
            ' the amount twice. It reaches d_51_ISPT_SA_ only if this runs first.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("53A").Total

            CONCEPTOS.Item("53A").Exento = 0
            CONCEPTOS.Item("53A").Gravado = CONCEPTOS.Item("53A").Total - CONCEPTOS.Item("53A").Exento

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same handling as d_53A_CUOTA_SIND_EXTRAORD for "53B": the capture, the addition into "PGR1"
    ''' and the fully taxable split.
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES

            If CONCEPTOS.Item("53B").Capturado Then
                CONCEPTOS.Item("53B").Total = CONCEPTOS.Item("53B").Cap1
            End If
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("53B").Total

            CONCEPTOS.Item("53B").Exento = 0
            CONCEPTOS.Item("53B").Gravado = CONCEPTOS.Item("53B").Total - CONCEPTOS.Item("53B").Exento
        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "53C" from a capture or from worker data. A computed value is written only when
    ''' CategoriaFactor starts with "S"; in other cases the Total keeps its previous value.
    ''' </summary>
    Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If CONCEPTOS.Item("53C").Capturado Then
                CONCEPTOS.Item("53C").Total = CONCEPTOS.Item("53C").Cap1
            Else
                ' These calls load contract and related data onto the worker object, so
                ' TipoContratacion is filled in before it is tested below; the loaded data stays
                ' on the passed-in worker.
                TRABAJADOR.GetTrabajadorDatosContrato()
                TRABAJADOR.GetTrabajadorDatosInfonavit()
                If Mid(TRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                    If TRABAJADOR.TipoContratacion.Trim = "EVENTUAL" Then
                        ' For "EVENTUAL" contracts the amount is a fixed factor times the "DVIG",
                        ' "SEPD" and "DFXV" days; any other contract type gets 10, and only in a
                        ' month-end period.
                        CONCEPTOS.Item("53C").Total = 0.3287678438747263 * (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DFXV").Total)
                    Else 'eventual de planta o planta
                        If PERIODO.IsMesFin Then CONCEPTOS.Item("53C").Total = 10
                    End If
                End If
                CONCEPTOS.Item("53C").Total = CONCEPTOS.Item("53C").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps "54" and "54A" equal. A captured non-zero Cap1 goes to both, a capture with Cap1 zero
    ''' changes neither, and without a capture both copy "42", which must already be computed.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("54").Capturado Then
                If CONCEPTOS.Item("54").Cap1 <> 0 Then
                    CONCEPTOS.Item("54").Total = CONCEPTOS.Item("54").Cap1
                    CONCEPTOS.Item("54A").Total = CONCEPTOS.Item("54").Cap1
                End If
            Else
                CONCEPTOS.Item("54").Total = CONCEPTOS.Item("42").Total
                CONCEPTOS.Item("54A").Total = CONCEPTOS.Item("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
