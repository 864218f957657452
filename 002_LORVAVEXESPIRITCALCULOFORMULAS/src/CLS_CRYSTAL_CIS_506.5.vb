' Computes the payroll earning concepts in the 41, 42, 43 and 44 groups for one worker and period
' by reading and writing entries in a shared concept collection keyed by concept code. Most
' methods follow the same pattern: when a concept is marked Capturado they take the amount from
' its Cap1, Cap2 or Cap3 fields, otherwise they derive it from the worker, the period, global
' parameters or other concepts. They then set Total, Exento and Gravado, and several add the
' result into the running PGR1 or PSGR totals. Because methods read totals that other concepts
' fill in (40B, DAUS, DIASO, DIASR, 13, 28, 44, 44A, 54, 71), the calling order decides which
' values they see. Each method catches its own exceptions and shows the message in a MessageBox,
' so a failure leaves the collection partly updated and the run continues.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO
#Region "CONCEPTOS DE PERCEPCION"

#Region "CONCEPTO 41A: PREMIO DE ASISTENCIA POR PUESTO (COMPAÑIA 012)"
    '----------------------------------------
    Public Function p_41A_PREMIO_ASISTENCIA_A_( _
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                    )
        'DESCRIPCION: FORMULAS PARA CALCULAR EL CONCEPTO DE NOMINA
        Try
            With mCONCEPTOS
                ' A captured amount in Cap2 takes priority over Cap1. Any bonus added below is
                ' added on top of this captured value. If the concept is not captured, the bonus
                ' is added to whatever Total already holds.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                With mTRABAJADOR
                    ' VB's And does not short-circuit, so both the company code and IsMesFin are
                    ' always evaluated. The bonus is added only in the last payroll of the month
                    ' for company 012.
                    If .ClaveCompania.Trim = "012" And
                        mPERIODO.IsMesFin Then
                        ' Mid takes three characters starting at position 5 of the trimmed
                        ' position key. For example "ABCD605X" yields "605" and earns 100. Keys
                        ' shorter than five characters yield an empty string and match no group.
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or
                           Mid(.ClavePuesto.Trim, 5, 3) = "615" Or
                           Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            ' Each position code appears in only one of the three lists, so at
                            ' most one of the 100, 150 or 80 amounts is added.
                            mCONCEPTOS.Item("41A").Total += 100
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or
                           Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or
                           Mid(.ClavePuesto.Trim, 5, 3) = "613" Or
                           Mid(.ClavePuesto.Trim, 5, 3) = "616" Or
                           Mid(.ClavePuesto.Trim, 5, 3) = "601" Or
                           Mid(.ClavePuesto.Trim, 5, 3) = "607" Or
                           Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                            mCONCEPTOS.Item("41A").Total += 80
                        End If
                    End If
                End With
                '----------------------------
                .Item("53E").Total = .Item("41A").Total

                '----------------------------
                .Item("PGR1").Total += .Item("41A").Total

                '--------------------
                .Item("41A").Exento = 0
                ' Exento is forced to zero, so the whole amount is taxable. The same full Total
                ' was copied into 53E and added to PGR1 above.
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTO 41B: ASISTENCIA PERFECTA (COMPAÑIA 005- SUC 005)"
    '----------------------------------------
    Public Function p_41B_ASISTENCIA_PERFECTA_( _
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                    )
        'DESCRIPCION: FORMULAS PARA CALCULAR EL CONCEPTO DE NOMINA

        Try
            With mCONCEPTOS
                ' A captured value always wins. The automatic value applies only to company 005
                ' with branch 005.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "005" And
                            .ClaveSucursal.Trim = "005" Then
                            ' Copies the first capture field of concept 40B, so 40B must already
                            ' hold its capture when this runs. For other workers who have no
                            ' capture, Total keeps whatever it held before.
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End With
                End If

                '----------------------------
                .Item("PGR1").Total += .Item("41B").Total

                '--------------------
                .Item("41B").Exento = 0
                ' The whole amount is taxable. It was already added to PGR1 before the exempt part
                ' was cleared.
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "CONCEPTO 41C: PREMIO DE ASISTENCIA PARA CC. 304 Y 1022 (COMPAÑIA 002)"
    '----------------------------------------
    Public Function p_41C_PREMIO_ASISTENCIA_CC_( _
                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                             )
        'DESCRIPCION: FORMULAS PARA CALCULAR EL CONCEPTO DE NOMINA
        Try
            ' Holds authorised-absence days minus the DIASO days; any nonzero result forfeits the
            ' automatic premium.
            Dim lnDiferencias As Double
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' Cap1 is treated as a number of days paid at the daily salary. For example,
                    ' Cap1 = 1 with a salary of 400 gives 400. The same amount is mirrored into
                    ' 40B as fully taxable.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' Automatic premium applies only to company 002, factor category "S", worker
                    ' types SNA or SPA, and departments 304 or 1022. Workers outside these keep
                    ' their existing 41C and 40B values.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And
                        mTRABAJADOR.CategoriaFactor = "S" And
                        (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or
                         mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                        (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or
                         mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                        ' Starts from one day's salary, then cancels it below if any absence was
                        ' recorded.
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario

                        ' For example, DAUS = 2 and DIASO = 2 gives 0, which keeps the premium.
                        ' DAUS = 3 and DIASO = 2 gives 1, which sets it to zero. Any nonzero DIASR
                        ' also sets it to zero.
                        lnDiferencias = .Item("DAUS").Total - .Item("DIASO").Total
                        If lnDiferencias <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        ' 40B always equals the final 41C amount for eligible workers, including
                        ' zero when the premium was forfeited.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If

                '-----------------------------------
                .Item("PGR1").Total += .Item("41C").Total

                '--------------------
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTO 41D: PREMIO PRODUCTIVIDAD"
    '----------------------------------------
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                            )
        'DESCRIPCION: FORMULAS PARA CALCULAR EL CONCEPTO DE NOMINA
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the amount; otherwise the existing Total is kept and
                ' still added to PGR1.
                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1

                '-----------------------------------
                .Item("PGR1").Total += .Item("41D").Total

                '------------------------
                .Item("41D").Exento = 0
                ' No exemption applies, so the full amount is taxable.
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTO 41E: PREMIO PRODUCTIVIDAD VENTAS"
    '----------------------------------------
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    )
        'DESCRIPCION: FORMULAS PARA CALCULAR EL CONCEPTO DE NOMINA
        Try
            With mCONCEPTOS
                ' Same capture rule as 41D: Cap1 when captured, otherwise the prior Total stands.
                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1

                '----------------------
                .Item("PGR1").Total += .Item("41E").Total

                '------------------------
                .Item("41E").Exento = 0
                ' Fully taxable; the amount was already added to PGR1.
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "OTRAS PERCEPCIONES"

#Region "CONCEPTO 42: FONDO DE AHORRO TRABAJADOR"
    '----------------------------------------
    Public Function p_42_FondoAhorro( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                        ByVal MOD_CALCULO As String _
                                       )
        'DESCRIPCION: FONDO DE AHORRO TRABAJADOR
        Dim lnDIASSINVAC As Double
        ' The daily base is selected below by the concept's AplicaUma flag, between the UMA and
        ' the minimum wage parameters.
        Dim lnDIASAFSBAS As Double
        ' Upper limit for the monthly amount, proportional to the days counted in the period.
        Dim lnBASEFAEMPTRAB As Double
        Dim lnFONDOAHORROMENSUAL As Double
        ' lnAcumFonAhoEmpExe is the exempt room still available after subtracting what EX42 has
        ' already accumulated this month.
        Dim lnExentoFondoAhorro As Double, lnAcumFonAhoEmpExe As Double
        Dim lnTASAFAEMPTRAB As Double
        Dim lnDIASPERIODO As Integer
        ' Extra days (vacation, DIASC, DPEND, SEPD) that are added to DVIG to get the days used
        ' for the contribution.
        Dim lnSALDOFA As Double = 0
        Dim lnVACACIONADOS As Double, lnAutorizados As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        '-------------------------------------------------
                        '----- CALCULO AUTOMATICO ------------------------
                        '-------------------------------------------------
                        lnDIASAFSBAS = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' IIf evaluates both parameter values and returns Object, which is
                        ' converted to Double. Exento_UMA chooses the exempt-limit base
                        ' independently of AplicaUma.
                        Dim AplicaUmaExento As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        'Sumar vacaciones cobradas en el periodo
                        lnVACACIONADOS = .Item("DVAC").Total
                        ' In settlement mode "F", vacation days are dropped from both the limit
                        ' base and the contribution days.
                        If MOD_CALCULO = "F" Then
                            lnVACACIONADOS = 0
                        End If

                        'CALCULO DE LA BASE DE CALCULO AFAEMPT
                        lnBASEFAEMPTRAB = ((lnDIASAFSBAS * 30 * 10 * 0.13) / 30) * (.Item("DNOM").Total + lnVACACIONADOS + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        'CALCULAR ACUMULADO GRAVADO VS ACUMULADO EXENTO
                        lnAcumFonAhoEmpExe = (AplicaUmaExento * 30 * 10 * 0.13)
                        ' The same formula without the day factor gives a fixed limit. The amount
                        ' already accumulated in the annual EX42 entry is subtracted from it.
                        lnAcumFonAhoEmpExe = lnAcumFonAhoEmpExe - mANUALES.Item("EX42").AcumuladoMensual
                        ' Clamped at zero, so once the accumulated exempt amount reaches the
                        ' limit, everything after that is taxable.
                        lnAcumFonAhoEmpExe = IIf(lnAcumFonAhoEmpExe <= 0, 0, lnAcumFonAhoEmpExe)

                        ' Read here but not used in the calculation that follows.
                        lnDIASPERIODO = mPERIODO.Dias

                        ' Captured path: the captured amount is used as is. The whole amount is
                        ' exempt, and the base and annual limits below are not applied.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1

                                lnFONDOAHORROMENSUAL = mCONCEPTOS.Item("42").Total
                            Else
                                lnFONDOAHORROMENSUAL = 0
                                mCONCEPTOS.Item("42").Total = lnFONDOAHORROMENSUAL
                            End If

                            '---------------------------
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                ' In settlement mode, a concept not flagged IsFiniquito is wiped:
                                ' all captures are zeroed and Capturado is cleared, so later
                                ' readers treat it as not captured.
                                lnFONDOAHORROMENSUAL = 0
                                mCONCEPTOS.Item("42").Cap1 = lnFONDOAHORROMENSUAL
                                mCONCEPTOS.Item("42").Cap2 = lnFONDOAHORROMENSUAL
                                mCONCEPTOS.Item("42").Cap3 = lnFONDOAHORROMENSUAL
                                mCONCEPTOS.Item("42").Total = lnFONDOAHORROMENSUAL
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            '---VERIFICAR MONTOS
                            lnExentoFondoAhorro = lnFONDOAHORROMENSUAL
                            ' With a capture, the exempt part equals the full amount, so nothing
                            ' from this concept reaches PSGR below.
                            .Item("42").Exento = lnExentoFondoAhorro
                        Else
                            ' InStr returns the match position, and any nonzero result counts as
                            ' True. The key is wrapped in commas, so the parameter list needs
                            ' commas at both ends for its first and last entries to match. Exiting
                            ' here leaves 42, EX42, PSGR and 13 untouched.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                            ' Superseded by the assignment a few lines below.
                            lnDIASSINVAC = .Item("DVIG").Total + lnVACACIONADOS + .Item("SEPD").Total + .Item("DPEND").Total

                            '---Dias base para el calculo de la aportacion
                            lnSALDOFA = lnVACACIONADOS + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            ' Authorised absences minus DIASO; these days are taken off the
                            ' contribution days.
                            lnAutorizados = .Item("DAUS").Total - .Item("DIASO").Total

                            ' VB names are case-insensitive, so this assigns lnDIASSINVAC. The
                            ' result is DVIG plus the extra days minus authorised absences.
                            lnDiasSinVac = .Item("DVIG").Total + lnSALDOFA - lnAutorizados
                            ' Negative day counts are floored at zero so the contribution cannot
                            ' go negative.
                            If lnDIASSINVAC <= 0 Then lnDIASSINVAC = 0

                            '---VERIFICAR PORCENTAJE DEL CALCULO
                            If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S") Then
                                lnTASAFAEMPTRAB = gPARAMS02.FondoAhorroSp
                            Else
                                lnTASAFAEMPTRAB = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, a daily salary of 500, 15 days and a rate of 0.05 gives
                            ' 375.
                            lnFONDOAHORROMENSUAL = mTRABAJADOR.SueldoDiario * lnDIASSINVAC * lnTASAFAEMPTRAB

                            '---
                            mCONCEPTOS.Item("42").Cap1 = lnDIASSINVAC
                            mCONCEPTOS.Item("42").Total = lnFONDOAHORROMENSUAL
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                ' Same settlement wipe as in the captured path. Because it sets
                                ' the local amount to zero, the limits below then yield zero as
                                ' well.
                                lnFONDOAHORROMENSUAL = 0
                                mCONCEPTOS.Item("42").Cap1 = lnFONDOAHORROMENSUAL
                                mCONCEPTOS.Item("42").Cap2 = lnFONDOAHORROMENSUAL
                                mCONCEPTOS.Item("42").Cap3 = lnFONDOAHORROMENSUAL
                                mCONCEPTOS.Item("42").Total = lnFONDOAHORROMENSUAL
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            '---------------------------------
                            '-----VERIFICAR LIMITE
                            If lnFONDOAHORROMENSUAL > lnBASEFAEMPTRAB Then
                                ' Caps the amount at the proportional base. For example, 2500
                                ' against a base of 1950 becomes 1950.
                                lnFONDOAHORROMENSUAL = lnBASEFAEMPTRAB
                            End If
                            If lnFONDOAHORROMENSUAL > lnAcumFonAhoEmpExe Then
                                ' The exempt part is the smaller of the capped amount and the
                                ' remaining annual room. For example, an amount of 1950 with 1000
                                ' of room gives 1000 exempt, and 950 flows to PSGR.
                                .Item("42").Exento = lnAcumFonAhoEmpExe
                            Else
                                .Item("42").Exento = lnFONDOAHORROMENSUAL
                            End If
                        End If
                        ' Both paths end here, so Total always holds the final amount, after the
                        ' limits in the automatic path.
                        .Item("42").Total = lnFONDOAHORROMENSUAL

                        '----------------------------
                        .Item("EX42").Total = .Item("42").Exento

                        '------------------------------------
                        ' Payroll type 6 clears the concept below, so its taxable part is not
                        ' added to PSGR.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        Else
                            ' Adds only the taxable portion, Total minus EX42, to the PSGR
                            ' accumulator.
                            .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                        End If

                        ' For company 001, workers flagged COMP_EJECUTIVA in the extra-data table
                        ' have the fund amount taken out of concept 13.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            ' Single quotes in the worker key are doubled so the DataTable.Select
                            ' filter expression stays well formed.
                            Dim rowD() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim lnCOMPEJEC As Boolean = False
                            ' A missing row or a DBNull value counts as False. The chosen value is
                            ' then converted to Boolean.
                            If rowD.Length > 0 Then lnCOMPEJEC = IIf(Not IsDBNull(rowD(0)("COMP_EJECUTIVA")), rowD(0)("COMP_EJECUTIVA"), False)
                            If lnCOMPEJEC Then
                                If .Item("13").Total > 0 Then
                                    ' Runs only when concept 13 already has a positive total, so
                                    ' 13 must be computed before this method to be reduced. After
                                    ' the subtraction 13 is treated as fully taxable.
                                    .Item("13").Total -= .Item("42").Total

                                    .Item("13").Exento = 0
                                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTO 42A: INTERESES FONDO DE AHORRO TRABAJADOR"
    '----------------------------------------
    Public Function p_42A_InteresesFondoAhorro( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                   )
        Try
            With mCONCEPTOS.Item("42A")
                ' The first nonzero capture in the order Cap1, Cap2, Cap3 becomes the total, or
                ' zero if all three are zero. An uncaptured concept keeps its prior Total.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                ' Both exempt and taxable parts are set to zero, and nothing is added to PGR1 or
                ' PSGR.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTO 43: VALES DE GASOLINA"
    '----------------------------------------
    Public Function p_43_ValesGasolina_( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        )
        'DESCRIPCION: FORMULAS PARA CALCULAR EL CONCEPTO DE NOMINA
        Try
            With mCONCEPTOS
                ' Cap1 is used only when captured. The amount is added to PGR1 as fully taxable.
                ' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43's Total, so
                ' whichever runs later determines the value.
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1

                '------------------------------------
                .Item("PGR1").Total += .Item("43").Total

                '----------------------------
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTO 44: DEVOLUCION DE FONDO DE AHORRO TRABAJADOR"
    '----------------------------------------
    Public Function p_44_DevolucionFondoAhorroTrabajador( _
                           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                           )
        'DESCRIPCION: LIQUIDACION DE FONDO DE AHORRO PARA EL TRABAJADOR
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mANUALES
                ' The concept object is held in a local variable, so the assignments below change
                ' the entry inside the collection.
                mCONCEPTO = mCONCEPTOS.Item("44")
                ' Captured amounts use the first nonzero of Cap1, Cap2 and Cap3, or zero if all
                ' are zero.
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
                    ' Without captures, the balance stored under code 54 is returned. If that
                    ' balance entry is absent, Total keeps its previous value.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        mCONCEPTO.Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                ' Exento and Gravado are both set to zero, and no accumulator is updated.
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTO 44A: DEVOLUCION DE FONDO DE AHORRO EMPRESA"
    '----------------------------------------
    Public Function p_44A_DevolucionFondoAhorroEmpresa( _
                           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                              )
        'DESCRIPCION: LIQUIDACION DE FONDO DE AHORRO PARA LA EMPRESA
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mANUALES
                ' Follows the same rules as concept 44, but reads the 54A balance instead of 54.
                mCONCEPTO = mCONCEPTOS.Item("44A")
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
                    ' If no 54A balance exists, the existing Total is left in place.
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        mCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTO 43: LIQUIDACIONFONDOAHORROTRABAJADOR"
    '----------------------------------------
    Public Function p_43_LiquidacionFondoAhorroTrabajador( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                               )
        'DESCRIPCION: LIQUIDACION DE FONDO DE AHORRO PARA EL TRABAJADOR
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                ' Writes concept 43's Total, which p_43_ValesGasolina_ also sets.
                mCONCEPTO = .Item("43")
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
                    ' Division binds tighter than subtraction, so half of 71 is subtracted. For
                    ' example, an annual accumulation of 1000 with 71 at 400 gives 1000 − 200 =
                    ' 800.
                    mCONCEPTO.Total = .Item("54").AcumuladoAnual - .Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTO 43A: LIQUIDACIONFONDOAHORROEMPRESA"
    '----------------------------------------
    Public Function p_43A_LiquidacionFondoAhorroEmpresa( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                              )
        'DESCRIPCION: LIQUIDACION DE FONDO DE AHORRO PARA LA EMPRESA
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                ' Uses the same formula as concept 43, both based on concept 54's annual
                ' accumulation.
                mCONCEPTO = .Item("43A")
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
                    ' As above, this is AcumuladoAnual minus half of concept 71's total, not half
                    ' of the difference.
                    mCONCEPTO.Total = .Item("54").AcumuladoAnual - .Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTO 44Z: LIQUIDACION DE FONDO DE AHORRO EMPRESAS Y TRABAJADOR"
    '----------------------------------------
    Public Function p_44Z_LIQFAEMPTRAB_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      )
        'DESCRIPCION: LIQUIDACION DE FONDO DE AHORRO EMPRESAS Y TRABAJADOR
        Try
            With mCONCEPTOS
                ' Captured path with all three capture fields at zero leaves Total unchanged
                ' rather than zeroing it.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Combines the two returns and concept 28, so 44, 44A and 28 must already be
                    ' computed when this runs.
                    .Item("44Z").Total = .Item("44").Total + _
                                         .Item("44A").Total + _
                                         .Item("28").Total
                End If
                ' The parts are cleared after being combined so the same money is reported only
                ' once, under 44Z. This happens in the captured path too, discarding those
                ' amounts.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                '--------------------
                .Item("44Z").Exento = 0
                ' Exento and Gravado are both set to zero, and no accumulator is updated.
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function

#End Region


#End Region

End Class
