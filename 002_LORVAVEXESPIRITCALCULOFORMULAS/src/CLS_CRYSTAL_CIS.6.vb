' Calculates a set of payroll concepts for one worker inside a shared concept collection keyed by
' code strings: attendance and productivity bonuses, the savings-fund contribution and its
' interest, gasoline vouchers, and savings-fund refunds and liquidations. Each routine first reads
' a concept's captured values (Capturado, Cap1 to Cap3) or derives a total from other concepts,
' worker fields, the period and global parameters, then writes Total, Exento and Gravado back into
' the same collection. Results travel only through the collection, since no function assigns its
' Object return value. Several routines add into the PGR1 accumulator and 42 adds into EXEN, so
' running a routine twice for the same worker counts it twice. Order matters: 41C writes 40B,
' which 41B reads; 44Z consumes and zeroes 44, 44A and 28; and both 43 routines write the Total of
' concept 43, so the later call wins.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

#Region "Calculos"
    '========================================================================================================================
    'RUTINAS DE CALCULOS PARA LOS CONCEPTOS.
    '41A PREMIO DE ASISTENVIA
    '41B ASISTENCIA PERFECTA
    '41C PREMIO DE ASISTENCIA CC
    '41D PREMIO DE PRODUCTIVIDAD
    '41E PRODUCTIVIDAD VENTAS
    '42 FONDO DE AHORRO
    '43 VALES DE GASOLINA
    '44 DEVOLUCION FONDO DE AHORRO TRABAJADOR
    '44A DEVOLUCION FONDO DE AHORRO EMPRESA
    '43 LIQUIDACION FONDO DE AHORRO TRABAJADOR
    '43A LIQUIDACION FONDO DE AHORRO EMPRESA
    '54 PFAHTRB , 54A , PFAHEMP
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'ESTE CONCEPTO AGREGARA A LA PERCEPCION GRAVADA
        'SUBFORMULA PARA 41A PREMIO DE ASISTENCIA A QUINCENAL
        Try
            Dim mREGISTRO As CLS_CONCEPTO
            With mCONCEPTOS
                Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                ' Precedence for a captured value: a nonzero Cap2 overrides Cap1. For example,
                ' Cap1=200 and Cap2=0 gives 200, while Cap2=250 gives 250. When 41A is not
                ' captured, Total keeps whatever value it already held.
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' Only for company 012 at month end, a fixed amount is added according to
                ' characters 5 to 7 of the trimmed position key. For example, "ABCD610X" yields
                ' "610" and adds 150. The three code groups do not overlap, so at most one
                ' addition applies, and it stacks on top of any captured amount.
                If mTRABAJ.ClaveCompania.Trim = "012" And mPER.IsMesFin = True Then
                    If Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "623" Then
                        mREGISTRO = .Item("41A")
                        mREGISTRO.Total += 100
                    End If
                    If Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "628" Then
                        mREGISTRO = .Item("41A")
                        mREGISTRO.Total += 150
                    End If
                    If Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJ.ClavePuesto.Trim, 5, 3) = "608" Then
                        mREGISTRO = .Item("41A")
                        mREGISTRO.Total += 80
                    End If
                End If
                ' 53E is assigned (not accumulated) the final 41A total, including the month-end
                ' addition. That same total then feeds the PGR1 accumulator.
                .Item("53E").Total = .Item("41A").Total
                mREGISTRO = .Item("PGR1")
                mREGISTRO.Total += .Item("41A").Total

                ' With Exento forced to zero, Gravado equals Total, so the whole amount is
                ' taxable. The same pattern recurs in the routines below that zero Exento.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount. Otherwise only company 005, branch 005 copies Cap1 (not
    ''' Total) of 40B. Every other worker keeps the Total that 41B already had.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mREGISTRO As CLS_CONCEPTO
            With mCONCEPTOS
                Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJ.ClaveCompania.Trim = "005" And mTRABAJ.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                mREGISTRO = .Item("PGR1")
                mREGISTRO.Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured case: Cap1 is multiplied by the daily salary, so Cap1=2 with SueldoDiario=300 gives
    ''' 600. The result is also copied into 40B, overwriting it, with 40B made fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'SUBFORMULA PARA 41C PREMIO DE ASISTENCIA CC CON RECIBO CAPTURADO
        Try
            Dim mREGISTRO As CLS_CONCEPTO
            With mCONCEPTOS
                Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
                Dim Diferencia As Double
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJ.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' Automatic eligibility requires all of the following: company 002,
                    ' CategoriaFactor "S" (compared without Trim, unlike the other fields), worker
                    ' type SNA or SPA, and department 304 or 1022. The premium is one daily
                    ' salary.
                    If mTRABAJ.ClaveCompania.Trim = "002" And mTRABAJ.CategoriaFactor = "S" And (mTRABAJ.TipoTrabajador.Trim = "SNA" Or mTRABAJ.TipoTrabajador.Trim = "SPA") And (mTRABAJ.ClaveDepartamento.Trim = "304" Or mTRABAJ.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJ.SueldoDiario
                        ' The premium is cancelled when DAUS differs from DIASO or when DIASR is
                        ' nonzero. For example, DAUS=3, DIASO=3, DIASR=0 keeps the salary, but
                        ' DAUS=3, DIASO=2 sets it to 0. 40B then receives the same value.
                        Diferencia = .Item("DAUS").Total - .Item("DIASO").Total
                        If Diferencia <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                mREGISTRO = .Item("PGR1")
                mREGISTRO.Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured Cap1 replaces Total; otherwise the existing Total is kept. Either way the amount is
    ''' added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mREGISTRO As CLS_CONCEPTO
            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                mREGISTRO = .Item("PGR1")
                mREGISTRO.Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as 41D: captured Cap1 or the existing Total, added to PGR1, with no exempt part.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mREGISTRO As CLS_CONCEPTO
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                mREGISTRO = .Item("PGR1")
                mREGISTRO.Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        'A LOS JUBILADOS NO SE LES PAGARA FONDO DE AHORRO
        Dim mFondoAhorro As Double = 0
        Dim mDiasFAHO As Double = 0
        Dim mDiasAlmacen As Double = 0
        Dim mDIAR As Double = 0 '--se declaro para obtener el resultado de la diferencia entre los dias de ausentismo y los dias otorgados
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim mDiasAusentismo As Double
            Dim mPorcentajeDescuentoFA As Double
            Dim mAusentismoSM As Double
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
                mCONCEPTO = mCONCEPTOS
                ' Builds the cap on the calculated fund: the zone minimum salary times 30×10×0.13,
                ' divided by 30, is 1.3 minimum salaries per day. It is multiplied by DNOM plus
                ' vacation days plus SEPD, DPEND and DIASO. With a minimum of 100 and 15 counted
                ' days, the cap is 130×15=1950.
                mAusentismoSM = gPARAMS02.SalarioMinimoZona
                mDiasAusentismo = mCONCEPTO.Item("DVAC").Total()
                ' In finiquito mode ("F"), vacation days are excluded from both the cap and the
                ' fund day count.
                If MOD_CALCULO = "F" Then 'se agrego el if para generar los cambios del finiquito
                    mDiasAusentismo = 0
                End If
                mAusentismoSM = mAusentismoSM * 30 * 10 * 0.13
                mAusentismoSM = (mAusentismoSM / 30) * (mCONCEPTO.Item("DNOM").Total() + mDiasAusentismo + mCONCEPTO.Item("SEPD").Total() + mCONCEPTO.Item("DPEND").Total() + mCONCEPTO.Item("DIASO").Total())
                mDiasFAHO = mPER.Dias
                ' Captured path: a nonzero Cap1 is the amount and zero means no contribution. The
                ' cap is not applied on this path.
                If mCONCEPTOS.Item("42").Capturado = True Then
                    If Not mCONCEPTOS.Item("42").Cap1 = 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        mFondoAhorro = mCONCEPTOS.Item("42").Total
                    Else
                        mFondoAhorro = 0
                        mCONCEPTOS.Item("42").Total = mFondoAhorro
                    End If
                    ' In finiquito mode, a concept not flagged IsFiniquito has all captures
                    ' cleared and Capturado reset, so 42 ends at zero. A later recalculation then
                    ' takes the computed path.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        mFondoAhorro = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondoAhorro
                        mCONCEPTOS.Item("42").Cap2 = mFondoAhorro
                        mCONCEPTOS.Item("42").Cap3 = mFondoAhorro
                        mCONCEPTOS.Item("42").Total = mFondoAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    .Item("42").Exento = mFondoAhorro
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                Else
                    ' The department and position exclusion parameters are comma-delimited lists
                    ' searched for ",key,". The list must therefore begin and end with a comma for
                    ' its first and last entries to match, as in ",304,1022,". Exiting here leaves
                    ' 42, EX42 and EXEN exactly as they were.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJ.ClaveDepartamento.Trim & ",") <> 0 Then
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJ.ClavePuesto.Trim & ",") <> 0 Then
                        Exit Function
                    End If
                    mDiasFAHO = .Item("DVIG").Total() + mDiasAusentismo + .Item("SEPD").Total() + .Item("DPEND").Total()
                    mDiasAlmacen = mDiasAusentismo + .Item("DIASC").Total() + .Item("DPEND").Total() + .Item("SEPD").Total()
                    mDIAR = .Item("DAUS").Total() - .Item("DIASO").Total()
                    ' Fund days equal DVIG plus (vacation + DIASC + DPEND + SEPD) minus (DAUS −
                    ' DIASO). The value assigned just above is overwritten. For example, DVIG=15,
                    ' DAUS=2, DIASO=1 and other counts at zero gives 14 days. A negative result is
                    ' clamped to 0.
                    mDiasFAHO = .Item("DVIG").Total() + mDiasAlmacen - mDIAR

                    If mDiasFAHO <= 0 Then
                        mDiasFAHO = 0
                    End If
                    ' Worker types beginning with "S" use the FondoAhorroSp rate and all others
                    ' use FondoAhorroCp. The amount is daily salary × days × rate, so 300 × 14 ×
                    ' 0.1 = 420.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcentajeDescuentoFA = gPARAMS02.FondoAhorroSp
                    Else
                        mPorcentajeDescuentoFA = gPARAMS02.FondoAhorroCp
                    End If
                    mFondoAhorro = mTRABAJ.SueldoDiario() * mDiasFAHO * mPorcentajeDescuentoFA
                    ' On this path Cap1 stores the day count, not the amount.
                    .Item("42").Cap1 = mDiasFAHO
                    .Item("42").Total = mFondoAhorro
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        mFondoAhorro = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondoAhorro
                        mCONCEPTOS.Item("42").Cap2 = mFondoAhorro
                        mCONCEPTOS.Item("42").Cap3 = mFondoAhorro
                        mCONCEPTOS.Item("42").Total = mFondoAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    ' The cap is applied after the finiquito zeroing, and the capped value then
                    ' overwrites Total below.
                    If mFondoAhorro > mAusentismoSM Then mFondoAhorro = mAusentismoSM
                End If
                ' This common tail runs for both paths. The final amount goes to 42 and EX42 and
                ' is added to the EXEN accumulator. Because the whole amount is exempt, Gravado
                ' for 42 becomes 0.
                .Item("42").Total = mFondoAhorro
                .Item("EX42").Total = mFondoAhorro
                mCONCEPTOS.Item("EXEN").Total += .Item("EX42").Total()
                .Item("42").Exento = mFondoAhorro
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                'JUBILADOS NO PAGA FONDO DE AHORRO
                If mPER.TipoNomina = 6 Then
                    ' This zeroing runs last, so it overrides both the captured and the calculated
                    ' amount.
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If
                ' Company 001 only: the worker's row in gdtDATOsEXTRAS supplies the COMP_EJECUTIVA
                ' flag. A missing row or DBNull counts as False, and under Option Strict Off the
                ' IIf result converts to Boolean.
                If mTRABAJ.ClaveCompania.Trim = "001" Then
                    Dim dataRows() As DataRow
                    Dim mEjecutivo As Boolean = False

                    ' Single quotes in the key are doubled so the DataTable.Select filter literal
                    ' stays valid.
                    dataRows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJ.Clave.Trim.Replace("'", "''") & "'")

                    If dataRows.Length > 0 Then mEjecutivo = IIf(Not IsDBNull(dataRows(0)("COMP_EJECUTIVA")), dataRows(0)("COMP_EJECUTIVA"), False)

                    If mEjecutivo = True Then
                        ' For an executive with a positive concept 13, the fund amount is
                        ' subtracted from it and 13 becomes fully taxable. For example, 5000 − 420
                        ' = 4580.
                        If .Item("13").Total() > 0 Then
                            .Item("13").Total = .Item("13").Total() - .Item("42").Total()
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' A captured value takes the first nonzero among Cap1, Cap2 and Cap3, or 0 if all are
            ' zero. An uncaptured 42A keeps its existing Total. Exento and Gravado are both set to
            ' 0.
            With mCONCEPTOS.Item("42A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This routine takes only three parameters. A captured Cap1 replaces Total, which is added to
    ''' PGR1 and fully taxable. The liquidation routine below also writes the Total of concept 43.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mREGISTRO As CLS_CONCEPTO
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                mREGISTRO = .Item("PGR1")
                mREGISTRO.Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' A captured value uses the Cap1, Cap2, Cap3 cascade. Otherwise Total comes from the
            ' balance of 54 in mSALDOS, and when that balance entry is absent Total is left
            ' unchanged. Exento and Gravado end at 0.
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' Same flow as 44, but the uncaptured amount comes from the balance of 54A.
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Uncaptured case: the annual accumulation of 54 minus half the total of 71. For
            ' example, 12000 − 800/2 = 11600. Exento and Gravado are not touched here.
            With mCONCEPTOS.Item("43")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual) - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same flow as the 43 liquidation, but based on the annual accumulation of 54A, still
            ' reduced by half of 71.
            With mCONCEPTOS.Item("43A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Total = (mCONCEPTOS.Item("54A").AcumuladoAnual) - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' In this cascade, if all three captures are zero Total is left as it was rather
                ' than set to 0. Uncaptured, the total is 44 + 44A + 28, so 5000 + 5000 + 300
                ' gives 10300.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    Else
                        If .Item("44Z").Cap2 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2
                        Else
                            If .Item("44Z").Cap3 <> 0 Then
                                .Item("44Z").Total = .Item("44Z").Cap3
                            End If
                        End If
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source concepts are zeroed so their amounts appear only under 44Z. This
                ' routine must therefore run after 44, 44A and 28 have been calculated.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
