' Option Strict Off lets the Object results of IIf be assigned to Double variables without casts.
' Each public method computes one payroll concept, keyed by code, in the shared
' CLS_COLLECTION_CONCEPTOS. It reads the captured inputs (Capturado, Cap1, Cap2, Cap3) and the
' worker's SueldoDiario, writes Total, and splits it into Exento and Gravado. Several methods also
' add their Total to the "PGR1" concept or their exempt part to accumulator concepts such as
' "EX10", "EXEN", "EX17", "EX18" and "EX19". Exempt caps are built from gPARAMS02, using
' UMA_Diario or SalarioMinimoDf depending on a per-concept flag. Call order matters: p_10C reads
' the exempt amounts of 10, 17 and 18, and p_13 reads day-count concepts, so those must already be
' filled in. Errors are shown in a message box and not rethrown.
Option Strict Off
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Splits double pay for Dias days into a five-slot array: (0) gross double pay, (1) exempt
    ''' part, (2) taxable part, and (3) the running exempt total after this amount, which callers
    ''' can pass back as AcumEx; slot (4) is never written. When Dias is 0 or negative, every slot
    ''' stays 0. The cap scales with the caller-supplied nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
  ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Dim mPERIODOx As CLS_PERIODO
        Dim TopeSMG, TopeSMG_DESCANSO As Double
        Dim MONTO_SUELDO_DIA As Double
        Dim MONTO_SUELDO_FESTIVOTRABAJADO(4) As Double
        Try
            mTRABAJADORx = mTRABAJADOR
            mPERIODOx = mPERIODO
            If Dias > 0 Then
                ' IIf evaluates both branches and returns Object; ExentoUMA selects which daily
                ' base the cap uses.
                TopeSMG = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is five daily bases per exempt unit, e.g. base 100 and nExentos 1 give
                ' 500.
                TopeSMG_DESCANSO = TopeSMG * 5 * nExentos
                MONTO_SUELDO_FESTIVOTRABAJADO(0) = mTRABAJADORx.SueldoDiario * 2 * Dias
                ' A worker earning at or under the base has the whole double pay exempt, and slot
                ' (2) stays 0.
                If mTRABAJADORx.SueldoDiario <= TopeSMG Then
                    MONTO_SUELDO_FESTIVOTRABAJADO(1) = MONTO_SUELDO_FESTIVOTRABAJADO(0)
                    MONTO_SUELDO_FESTIVOTRABAJADO(3) = MONTO_SUELDO_FESTIVOTRABAJADO(0)
                Else
                    ' Half of the double pay is exempt up to the cap. For example, SueldoDiario
                    ' 300 and Dias 1 give (0)=600, and half is 300 ≤ 500, so (1), (2) and (3) are
                    ' all 300.
                    If MONTO_SUELDO_FESTIVOTRABAJADO(0) / 2 <= TopeSMG_DESCANSO Then
                        MONTO_SUELDO_FESTIVOTRABAJADO(1) = MONTO_SUELDO_FESTIVOTRABAJADO(0) / 2
                        MONTO_SUELDO_FESTIVOTRABAJADO(2) = MONTO_SUELDO_FESTIVOTRABAJADO(0) / 2
                        MONTO_SUELDO_FESTIVOTRABAJADO(3) = MONTO_SUELDO_FESTIVOTRABAJADO(0) / 2
                    Else
                        MONTO_SUELDO_FESTIVOTRABAJADO(1) = TopeSMG_DESCANSO
                        MONTO_SUELDO_FESTIVOTRABAJADO(2) = MONTO_SUELDO_FESTIVOTRABAJADO(0) - TopeSMG_DESCANSO
                        MONTO_SUELDO_FESTIVOTRABAJADO(3) = TopeSMG_DESCANSO
                    End If
                End If
                ' This also applies the cap to exemptions already used. Continuing the example
                ' with AcumEx 250: 250+300=550 > 500, so (1)=500−250=250, (2)=600−250=350, and (3)
                ' is pinned at 500.
                If AcumEx + MONTO_SUELDO_FESTIVOTRABAJADO(3) > TopeSMG_DESCANSO Then
                    MONTO_SUELDO_FESTIVOTRABAJADO(1) = TopeSMG_DESCANSO - AcumEx
                    ' If AcumEx already exceeds the cap, the exempt slot is floored at 0 so the
                    ' whole amount becomes taxable.
                    If MONTO_SUELDO_FESTIVOTRABAJADO(1) < 0 Then MONTO_SUELDO_FESTIVOTRABAJADO(1) = 0
                    MONTO_SUELDO_FESTIVOTRABAJADO(2) = MONTO_SUELDO_FESTIVOTRABAJADO(0) - MONTO_SUELDO_FESTIVOTRABAJADO(1)
                    MONTO_SUELDO_FESTIVOTRABAJADO(3) = TopeSMG_DESCANSO
                Else
                    ' Under the cap, slot (3) carries the new running exempt total.
                    MONTO_SUELDO_FESTIVOTRABAJADO(3) = AcumEx + MONTO_SUELDO_FESTIVOTRABAJADO(3)
                End If
            End If
            Return MONTO_SUELDO_FESTIVOTRABAJADO
        Catch EX As Exception
            ' After the message the function ends without a Return, so the caller receives Nothing
            ' and must check for it before indexing.
            MessageBox.Show("SUB_DESCANSO_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the passed nExentos is ignored and recomputed from
    ''' Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
  ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Dim mPERIODOx As CLS_PERIODO
        Dim TopeSMG, TopeSMG_DESCANSO As Double
        Dim MONTO_SUELDO_DIA As Double
        Dim MONTO_SUELDO_FESTIVOTRABAJADO(4) As Double
        Try
            mTRABAJADORx = mTRABAJADOR
            mPERIODOx = mPERIODO
            If Dias > 0 Then
                TopeSMG = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Partial days round up to a whole exempt unit: Dias 2.5 gives Fix 2 with a
                ' fraction of 0.5, so nExentos is 3, while Dias 2 stays 2. CDec avoids
                ' floating-point noise in the fraction test.
                nExentos = IIf((Dias - Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                TopeSMG_DESCANSO = TopeSMG * 5 * nExentos
                MONTO_SUELDO_FESTIVOTRABAJADO(0) = mTRABAJADORx.SueldoDiario * 2 * Dias
                If mTRABAJADORx.SueldoDiario <= TopeSMG Then
                    MONTO_SUELDO_FESTIVOTRABAJADO(1) = MONTO_SUELDO_FESTIVOTRABAJADO(0)
                    MONTO_SUELDO_FESTIVOTRABAJADO(3) = MONTO_SUELDO_FESTIVOTRABAJADO(0)
                Else
                    If MONTO_SUELDO_FESTIVOTRABAJADO(0) / 2 <= TopeSMG_DESCANSO Then
                        MONTO_SUELDO_FESTIVOTRABAJADO(1) = MONTO_SUELDO_FESTIVOTRABAJADO(0) / 2
                        MONTO_SUELDO_FESTIVOTRABAJADO(2) = MONTO_SUELDO_FESTIVOTRABAJADO(0) / 2
                        MONTO_SUELDO_FESTIVOTRABAJADO(3) = MONTO_SUELDO_FESTIVOTRABAJADO(0) / 2
                    Else
                        MONTO_SUELDO_FESTIVOTRABAJADO(1) = TopeSMG_DESCANSO
                        MONTO_SUELDO_FESTIVOTRABAJADO(2) = MONTO_SUELDO_FESTIVOTRABAJADO(0) - TopeSMG_DESCANSO
                        MONTO_SUELDO_FESTIVOTRABAJADO(3) = TopeSMG_DESCANSO
                    End If
                End If
                If AcumEx + MONTO_SUELDO_FESTIVOTRABAJADO(3) > TopeSMG_DESCANSO Then
                    MONTO_SUELDO_FESTIVOTRABAJADO(1) = TopeSMG_DESCANSO - AcumEx
                    If MONTO_SUELDO_FESTIVOTRABAJADO(1) < 0 Then MONTO_SUELDO_FESTIVOTRABAJADO(1) = 0
                    MONTO_SUELDO_FESTIVOTRABAJADO(2) = MONTO_SUELDO_FESTIVOTRABAJADO(0) - MONTO_SUELDO_FESTIVOTRABAJADO(1)
                    MONTO_SUELDO_FESTIVOTRABAJADO(3) = TopeSMG_DESCANSO
                Else
                    MONTO_SUELDO_FESTIVOTRABAJADO(3) = AcumEx + MONTO_SUELDO_FESTIVOTRABAJADO(3)
                End If
            End If
            Return MONTO_SUELDO_FESTIVOTRABAJADO
        Catch EX As Exception
            ' As in SUB_DESCANSO_, an exception leaves the caller with Nothing.
            MessageBox.Show("SUB_FESTIVO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 10A is fully taxable and is added to PGR1. Like every public method here, it
    ''' declares no return type, so it returns Nothing and works only through side effects on the
    ''' collection.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' When not captured, Total keeps whatever value it already held and is still added
                ' to PGR1.
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1

                'SALDO SOBRE SUELDO (ANTES DE RENTA)
                .Item("PGR1").Total += .Item("10A").Total
                ' No exemption applies, so Gravado equals Total.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_10A_HorasDobles : " & EX.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 10C from captured hours and splits it into exempt and taxable parts. The
    ''' combined-cap check reads the Exento of concepts 10, 17 and 18, so those must be computed
    ''' before this runs.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mPERIODOx As CLS_PERIODO
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Dim SalMinGen18, TopeISPTExento As Double
        Dim SalMinGen18SM, TopeISPTExentoSM As Double
        Dim SalMinGen15, TopeISPTExento15 As Double
        Dim Top18, Top15, TopTT, Limpio18 As Double
        Dim TipoApoyoMedicos As String
        Try
            mPERIODOx = mPERIODO
            With mCONCEPTOS
                mTRABAJADORx = mTRABAJADOR
                If .Item("10C").Capturado = True Then
                    ' Cap1 is multiplied by one seventh of the daily wage, doubled; e.g. Cap1 3
                    ' and SueldoDiario 700 give 3 × 100 × 2 = 600.
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADORx.SueldoDiario / 7) * 2
                    ' Exento and Gravado are reset only when captured; an uncaptured 10C keeps its
                    ' previous values.
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' AplicaUma is compared to the text "SI"; any other value selects
                    ' SalarioMinimoDf.
                    SalMinGen18 = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TopeISPTExento = SalMinGen18 * 5
                    If .Item("10C").Total <> 0 Then
                        ' At or under the base daily amount the whole total is exempt, and the
                        ' combined cap below is skipped.
                        If mTRABAJADORx.SueldoDiario <= SalMinGen18 Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half is exempt up to five daily bases, e.g. total 600 with base 100
                            ' exempts 300 and taxes 300.
                            If .Item("10C").Total / 2 <= TopeISPTExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = TopeISPTExento
                                .Item("10C").Gravado = .Item("10C").Total - TopeISPTExento
                            End If
                            'VALIDAR QUE SUMA DE CONCEPTOS EXCEDA TOPE ISPTEXENTO
                            Limpio18 = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            ' The combined cap counts exemptions already given by 10, 17 and 18.
                            ' With cap 500, Limpio18 400 and 10C exempt 300, the sum 700 exceeds
                            ' 500, so 10C exempt becomes Max(0, 100) = 100 and taxable becomes
                            ' 500.
                            If (Limpio18 + .Item("10C").Exento) > TopeISPTExento Then
                                .Item("10C").Exento = Max(0, TopeISPTExento - (Limpio18))
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If
                        ' Both accumulators are added to, so calling this more than once in a run
                        ' adds the exemption again.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 12 uses the same pattern as 10A: an optional captured amount, added to PGR1, fully
    ''' taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc
            Dim mPERIODOx As CLS_PERIODO
            With mCONCEPTOS
                mTRABAJADORx = mTRABAJADOR
                mPERIODOx = mPERIODO
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                'SALDO SOBRE SUELDO (ANTES DE RENTA)
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13 is computed only for company keys 001 through 005. It is either a captured amount
    ''' or 13 percent of daily wage times counted days, capped by a multiple of the daily base, and
    ''' is always fully taxable.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOx As CLS_PERIODO
        Dim SalMinGen, PRIMA_BRUTA_DIARIA, DIAS_DEL_AGUINALDO, DIAS_TRABAJADOS, DIAS_FALTADOS, DIAS_DE_ZONA, DIAS_PAGADOS, DIAS_FALTADOS_PER_ANTE, DIAS_DE_ZONA_PRIMAXTRAB, CANTIDAD_DE_ZONA As Double
        Dim AguinaldoFiscal_X_DIAS_PAGADOS, AguinaldoFiscal_X_MESES_TRAB_AÑO, PRIMA_X_DIAS_PAGADOS As Double
        Dim AguinaldoFiscal_X_DIAS_PAGADOS_UMA, varExentoAguinaldo, varExentoAguinaldo_UMA As Double
        Dim AguinaldoFiscal_X_MES_TRAB_AÑO_UMA, PRIMA_X_DIAS_PAGADOS_UMA As Double
        Dim DIASDELSEMESTRE, nDia As Integer
        Dim DIAS_DE_ZONA_PASADO, DIAS_DE_ZONA_PER_ANTERIOR As Double
        Dim DIAS_TRABAJADOS_CALC As Double
        Dim IQ_X_DIA_PAGADO, FONACOT_X_BIMENSUAL, FdoAhorro_X_BIMENSUAL, CANTI_PUNT_ASIST As Double
        Dim CANTIDAD_SUELDO_SMG_x_DIAS, PREM_PUNT_ASIST_MAX As Double
        Dim PRMAXT_PAGADO_PER_ANTER As Double
        Dim DIAS_DE_PERIODO As Double
        Dim IQ_PERIODO_LIMITE As Double
        Dim DIAS_IQ_PERIODO_LIMITE As Double
        Dim FACTOR_COMP_EJECUTIVA As Double
        Dim sAgreg_Excep_IQ_DiasGanad As String
        Dim sCvePrimaVac As String
        Dim DvigPercPrimVac, DvigPagMesBisiGranjas As Double
        'TARJETA INFORMATIVA
        Dim UMA_DIARIO, TopeAuxExentoAguinaldoPTU As Double
        Dim bComp_Ejecutiva As Boolean
        Dim dNoPagaFondoAhorro As Double = 0
        Dim dFondoAhorro As Double = 0
        Dim vbExentoUma As String
        Dim bNoPasaCompEjecutivaFaltaInicio As Boolean = False
        Try
            mPERIODOx = mPERIODO
            mTRABAJADORx = mTRABAJADOR
            mCONCEPTOSx = mCONCEPTOS
            ' AplicaUma of concept 13 selects the daily base used for the cap.
            UMA_DIARIO = IIf(mCONCEPTOSx.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            DIASDELSEMESTRE = mPERIODOx.Dias
            CANTIDAD_SUELDO_SMG_x_DIAS = 0
            ' Total is cleared first, so paths that compute nothing leave 0, including other
            ' companies and early exits.
            mCONCEPTOSx.Item("13").Total = CANTIDAD_SUELDO_SMG_x_DIAS

            ' Keys are compared after trimming; for any other company the method leaves Exento and
            ' Gravado untouched.
            If mTRABAJADORx.ClaveCompania.Trim = "001" Or mTRABAJADORx.ClaveCompania.Trim = "002" Or mTRABAJADORx.ClaveCompania.Trim = "003" Or mTRABAJADORx.ClaveCompania.Trim = "004" Or mTRABAJADORx.ClaveCompania.Trim = "005" Then
                ' A nonzero captured Cap1 is taken as the amount. With Cap1 at 0, Cap3 equal to 1
                ' requests the computed value and anything else gives 0. An uncaptured concept is
                ' always computed.
                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        CANTIDAD_SUELDO_SMG_x_DIAS = mCONCEPTOS.Item("13").Total
                    ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                        bComp_Ejecutiva = True
                    Else
                        CANTIDAD_SUELDO_SMG_x_DIAS = 0
                        mCONCEPTOS.Item("13").Total = CANTIDAD_SUELDO_SMG_x_DIAS
                    End If
                Else
                    bComp_Ejecutiva = True
                End If
                If bComp_Ejecutiva = True Then
                    Dim rsSeleccion() As DataRow
                    ' Single quotes in the worker key are doubled so the DataTable.Select filter
                    ' expression stays well-formed.
                    rsSeleccion = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADORx.Clave.Trim.Replace("'", "''") & "'")
                    Dim CompEjecutiva As Boolean = False
                    If rsSeleccion.Length > 0 Then
                        ' A missing row or a DBNull COMP_EJECUTIVA is treated as False, and
                        ' nothing is computed.
                        CompEjecutiva = IIf(Not IsDBNull(rsSeleccion(0).Item("COMP_EJECUTIVA")), rsSeleccion(0).Item("COMP_EJECUTIVA"), False)
                    End If
                    If CompEjecutiva = True Then

                        ' InStr returns a position, and any nonzero value counts as True. A match
                        ' leaves via Exit Try, skipping the Exento/Gravado assignment below, with
                        ' Total already 0.
                        If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADORx.ClaveDepartamento.Trim) Then Exit Try
                        If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADORx.ClavePuesto.Trim) Then Exit Try

                        DIAS_TRABAJADOS = mCONCEPTOSx.Item("DVIG").Total + mCONCEPTOSx.Item("DVAC").Total + mCONCEPTOSx.Item("SEPD").Total
                        DIAS_DE_PERIODO = mCONCEPTOSx.Item("DVAC").Total + mCONCEPTOSx.Item("DIASC").Total + mCONCEPTOSx.Item("DPEND").Total
                        DIAS_FALTADOS = mCONCEPTOSx.Item("DAUS").Total

                        ' The counted days are DVIG + DVAC + DIASC + DPEND − DAUS + DIASO; the sum
                        ' assigned two lines above is overwritten here.
                        DIAS_TRABAJADOS = mCONCEPTOSx.Item("DVIG").Total + DIAS_DE_PERIODO - DIAS_FALTADOS
                        DIAS_TRABAJADOS += mCONCEPTOSx.Item("DIASO").Total

                        ' Negative counts, for example absences exceeding days, are floored at 0
                        ' so the amount cannot go negative.
                        If DIAS_TRABAJADOS <= 0 Then DIAS_TRABAJADOS = 0
                        FACTOR_COMP_EJECUTIVA = 0.13
                        ' This simplifies to UMA_DIARIO × 1.3 × days; e.g. base 100 and 7 days
                        ' give a cap of 910.
                        AguinaldoFiscal_X_DIAS_PAGADOS = (UMA_DIARIO * 10 * 30 * 0.13) / 30 * (DIAS_TRABAJADOS)

                        CANTIDAD_SUELDO_SMG_x_DIAS = (mTRABAJADORx.SueldoDiario) * 0.13 * (DIAS_TRABAJADOS)
                        ' Continuing the example, SueldoDiario 1200 gives 1200 × 0.13 × 7 = 1092,
                        ' which is cut to 910.
                        If CANTIDAD_SUELDO_SMG_x_DIAS > AguinaldoFiscal_X_DIAS_PAGADOS Then CANTIDAD_SUELDO_SMG_x_DIAS = AguinaldoFiscal_X_DIAS_PAGADOS

                        ' Cap2 keeps a copy of the computed amount alongside Total.
                        mCONCEPTOSx.Item("13").Cap2 = CANTIDAD_SUELDO_SMG_x_DIAS
                        mCONCEPTOSx.Item("13").Total = CANTIDAD_SUELDO_SMG_x_DIAS
                        'CALCULA EL CONCEPTO COMP_EJECUTIVA
                        '----------------------------------------------------------------------------------------------------------------------
                    End If
                End If
                ' Reached after a captured amount or a completed calculation, so Gravado equals
                ' whatever amount was chosen.
                mCONCEPTOSx.Item("13").Exento = 0
                mCONCEPTOSx.Item("13").Gravado = CANTIDAD_SUELDO_SMG_x_DIAS
            End If
        Catch EX As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13A: optional captured amount, added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc
            Dim mPERIODOx As CLS_PERIODO
            With mCONCEPTOS
                mTRABAJADORx = mTRABAJADOR
                mPERIODOx = mPERIODO
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                'SALDO SOBRE SUELDO (ANTES DE RENTA)
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 14 tests Cap1 &lt;&gt; 0 instead of Capturado, so a captured zero does not overwrite
    ''' an existing Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc
            Dim mPERIODOx As CLS_PERIODO
            With mCONCEPTOS
                mTRABAJADORx = mTRABAJADOR
                mPERIODOx = mPERIODO
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                'SALDO SOBRE SUELDO (ANTES DE RENTA)
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 15 pays Cap1 shifts at double the daily wage plus the fixed amount in Cap2, all
    ''' taxable, and does not touch PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then 'Para q agarre la captura u.u
                    If .Item("15").Cap1 <> 0 Then
                        ' E.g. Cap1 2 and SueldoDiario 300 give 1200.
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' When not captured, the same formula applies, so a zero Cap1 yields 0 as in
                    ' the captured branch.
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                End If
                ' Cap2 is added on top, e.g. 1200 + 100 = 1300.
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 16 is a fully exempt amount: days in Cap1 at the daily wage, or the amount in Cap2
    ''' when Cap1 is zero.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = (.Item("16").Cap1 * mTRABAJADORx.SueldoDiario)
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                ' When not captured, the existing Total is kept and still marked entirely exempt.
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch EX As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 16A: the captured Cap1 replaces Total, then Cap2 is added; the result goes to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                ' When not captured, Cap2 is added to the existing Total rather than to zero.
                .Item("16A").Total += .Item("16A").Cap2
                'SALDO SOBRE SUELDO (ANTES DE RENTA)
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 16B follows the same Cap1-then-Cap2 pattern as 16A, including adding Cap2 to an
    ''' existing Total when not captured.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                'SALDO SOBRE SUELDO (ANTES DE RENTA)
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 17B follows the same Cap1-then-Cap2 pattern as 16A, is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                'SALDO SOBRE SUELDO (ANTES DE RENTA)
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 17 pays Cap1 days at double wage plus Cap2. Total is always recomputed, whether
    ''' captured or not, and half of it is exempt up to a cap that depends on the number of days.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim TopeSMG As Double = IIf(mCONCEPTOSx.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' E.g. Cap1 1, SueldoDiario 400 and Cap2 0 give 800.
            mCONCEPTOSx.Item("17").Total = mCONCEPTOSx.Item("17").Cap1 * mTRABAJADORx.SueldoDiario * 2 + mCONCEPTOSx.Item("17").Cap2
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("17").Total
            mCONCEPTOSx.Item("17").Exento = 0
            ' Under 2 days the cap is five daily bases, otherwise ten. With base 100, 800 gives
            ' half 400 ≤ 500, so 400 is exempt and 400 taxable. With Cap1 3, 2400 gives half 1200
            ' > 1000, so 1000 is exempt and 1400 taxable.
            If mCONCEPTOSx.Item("17").Cap1 < 2 Then 'LO PAGA
                If mCONCEPTOSx.Item("17").Total / 2 > TopeSMG * 5 Then
                    mCONCEPTOSx.Item("17").Exento = TopeSMG * 5
                Else
                    mCONCEPTOSx.Item("17").Exento = mCONCEPTOSx.Item("17").Total / 2
                End If
            Else
                If mCONCEPTOSx.Item("17").Total / 2 > TopeSMG * 10 Then
                    mCONCEPTOSx.Item("17").Exento = TopeSMG * 10
                Else
                    mCONCEPTOSx.Item("17").Exento = mCONCEPTOSx.Item("17").Total / 2
                End If
            End If
            ' EX17 is assigned, not accumulated, so repeated calls do not stack.
            mCONCEPTOSx.Item("EX17").Total = mCONCEPTOSx.Item("17").Exento
            mCONCEPTOSx.Item("17").Gravado = mCONCEPTOSx.Item("17").Total - mCONCEPTOSx.Item("17").Exento
        Catch EX As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 18 mirrors p_17 exactly, using its own AplicaUma flag and writing EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim TopeSMG As Double = IIf(mCONCEPTOSx.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mCONCEPTOSx.Item("18").Total = mCONCEPTOSx.Item("18").Cap1 * mTRABAJADORx.SueldoDiario * 2 + mCONCEPTOSx.Item("18").Cap2
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("18").Total
            mCONCEPTOSx.Item("18").Exento = 0
            If mCONCEPTOSx.Item("18").Cap1 < 2 Then 'LO PAGA
                If mCONCEPTOSx.Item("18").Total / 2 > TopeSMG * 5 Then
                    mCONCEPTOSx.Item("18").Exento = TopeSMG * 5
                Else
                    mCONCEPTOSx.Item("18").Exento = mCONCEPTOSx.Item("18").Total / 2
                End If
            Else
                If mCONCEPTOSx.Item("18").Total / 2 > TopeSMG * 10 Then
                    mCONCEPTOSx.Item("18").Exento = TopeSMG * 10
                Else
                    mCONCEPTOSx.Item("18").Exento = mCONCEPTOSx.Item("18").Total / 2
                End If
            End If
            mCONCEPTOSx.Item("EX18").Total = mCONCEPTOSx.Item("18").Exento
            mCONCEPTOSx.Item("18").Gravado = mCONCEPTOSx.Item("18").Total - mCONCEPTOSx.Item("18").Exento
        Catch EX As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 19 pays days times daily wage times gPARAMS02.PrimaDominical. Exemption is capped at
    ''' one daily base per day, with Exento_UMA choosing the base. Days come from Cap2 when nonzero,
    ''' otherwise from Cap1, and the exclusion rules apply only to the Cap1 path.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Dim mPERIODOx As CLS_PERIODO
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim TopeSMG, Limpio19, Limpio19_UMA As Double
        Try
            mTRABAJADORx = mTRABAJADOR
            mPERIODOx = mPERIODO
            mCONCEPTOSx = mCONCEPTOS
            'SUBESTO POR PERMISO ESPECIAL
            If mCONCEPTOSx.Item("19").Cap1 <> 0 Or mCONCEPTOSx.Item("19").Cap2 <> 0 Or mCONCEPTOSx.Item("19").Capturado Then
                'NO APLICA DOMINGO EXTRAS Y DIAS HABILES DE DESCANSO
                If mCONCEPTOSx.Item("19").Cap2 <> 0 Then
                    ' Cap2 days bypass all exclusion lists and the Sunday rest check below.
                    mCONCEPTOSx.Item("19").Total = (mCONCEPTOSx.Item("19").Cap2 * mTRABAJADORx.SueldoDiario) * gPARAMS02.PrimaDominical

                    ' This uses the Boolean Exento_UMA, not the AplicaUma text that other concepts
                    ' test.
                    Limpio19_UMA = IIf(mCONCEPTOSx.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' E.g. SueldoDiario 1000 with PrimaDominical 0.25 and 2 days gives 500; the
                    ' cap of 100 × 2 = 200 is exceeded, so 200 is exempt and 300 taxable.
                    If mCONCEPTOSx.Item("19").Total > Limpio19_UMA * mCONCEPTOSx.Item("19").Cap2 Then
                        mCONCEPTOSx.Item("EX19").Total = Limpio19_UMA * mCONCEPTOSx.Item("19").Cap2
                        mCONCEPTOSx.Item("19").Exento = Limpio19_UMA * mCONCEPTOSx.Item("19").Cap2
                        mCONCEPTOSx.Item("19").Gravado = mCONCEPTOSx.Item("19").Total - mCONCEPTOSx.Item("19").Exento
                    Else
                        mCONCEPTOSx.Item("EX19").Total = mCONCEPTOSx.Item("19").Total
                        mCONCEPTOSx.Item("19").Exento = mCONCEPTOSx.Item("19").Total
                        mCONCEPTOSx.Item("19").Gravado = mCONCEPTOSx.Item("19").Total - mCONCEPTOSx.Item("19").Exento
                    End If
                ElseIf mCONCEPTOSx.Item("19").Cap1 <> 0 Then
                    ' Keys are wrapped in commas so only whole entries match, which means each
                    ' parameter list must also start and end with a comma. An excluded worker gets
                    ' Capturado cleared and the method returns, leaving Total and the EX19 total
                    ' as they were.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADORx.TipoTrabajador.Trim & ",") <> 0 Then
                        mCONCEPTOSx.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADORx.ClaveDepartamento.Trim & ",") <> 0 Then
                        mCONCEPTOSx.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADORx.ClavePuesto.Trim & ",") <> 0 Then
                        mCONCEPTOSx.Item("19").Capturado = False
                        Exit Function
                    End If
                    'NO PAGA PRIMA DOMINICAL AL TRABAJADOR COE DESCANSO EN DOMINGO
                    If mTRABAJADORx.Descanso1.Trim = "DOMINGO" Or mTRABAJADORx.Descanso2.Trim = "DOMINGO" Then
                        ' Workers whose first or second rest day is exactly "DOMINGO" after
                        ' trimming are excluded in the same way.
                        mCONCEPTOSx.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same formula as the Cap2 path, using Cap1 as the day count.
                    mCONCEPTOSx.Item("19").Total = (mCONCEPTOSx.Item("19").Cap1 * mTRABAJADORx.SueldoDiario) * gPARAMS02.PrimaDominical
                    Limpio19_UMA = IIf(mCONCEPTOSx.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' E.g. SueldoDiario 400, PrimaDominical 0.25 and Cap1 2 give 200, which is not
                    ' above 200, so the whole amount is exempt and Gravado is 0.
                    If mCONCEPTOSx.Item("19").Total > Limpio19_UMA * mCONCEPTOSx.Item("19").Cap1 Then
                        mCONCEPTOSx.Item("EX19").Total = Limpio19_UMA * mCONCEPTOSx.Item("19").Cap1
                        mCONCEPTOSx.Item("19").Exento = Limpio19_UMA * mCONCEPTOSx.Item("19").Cap1
                        mCONCEPTOSx.Item("19").Gravado = mCONCEPTOSx.Item("19").Total - mCONCEPTOSx.Item("19").Exento
                    Else
                        mCONCEPTOSx.Item("EX19").Total = mCONCEPTOSx.Item("19").Total
                        mCONCEPTOSx.Item("19").Exento = mCONCEPTOSx.Item("19").Total
                        mCONCEPTOSx.Item("19").Gravado = mCONCEPTOSx.Item("19").Total - mCONCEPTOSx.Item("19").Exento
                    End If
                End If
            End If
        Catch EX As Exception
            ' The concept is left as far as it got before the failure.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & EX.Message)
        End Try
    End Function

End Class
