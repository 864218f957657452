' Payroll formulas for individual pay concepts: each method reads captured amounts and flags
' (Capturado, Cap1 to Cap3) from a shared collection of concepts keyed by code, then writes Total,
' Exento and Gravado back into those same entries. Many methods also add into running accumulator
' concepts such as PGR1 or PSGR, or mirror a result into a companion code such as 53E, 40B, EX42,
' EX44 or EX44A. The methods change the collection in place and return no value, so call order
' matters: 41B reads 40B.Cap1, 41C writes 40B, and 44Z consumes and then zeroes 44, 44A and 28.
' Each method catches its own exceptions and shows the message, leaving any writes made before the
' failure in place.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_INS : Implements I_FORMULARIO
#Region "PERCEPCIONES"
    ''' <summary>
    ''' A captured amount takes Cap2 when it is nonzero and falls back to Cap1 otherwise. For
    ''' company 012, at the end of the month, a fixed bonus keyed on characters 5 to 7 of the
    ''' trimmed position key is added to whatever Total already holds, whether it was captured or
    ''' set earlier. For example, position "ABCD610X" gives "610" and adds 150. The position codes
    ''' in the three lists do not overlap, so at most one bonus applies.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41A_PREMIO_ASISTENCIA_A_
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            If gCONCEPTOS("41A").Capturado Then
                If gCONCEPTOS("41A").Cap2 <> 0 Then
                    gCONCEPTOS("41A").Total = gCONCEPTOS("41A").Cap2
                Else
                    gCONCEPTOS("41A").Total = gCONCEPTOS("41A").Cap1
                End If
            End If
            ' VB's And does not short-circuit, so both sides are evaluated. If the position key
            ' has fewer than five characters, Mid returns an empty string and no bonus matches.
            If oTRABAJADOR.ClaveCompania.Trim = "012" And oPERIODO.IsMesFin Then
                If Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or
                                Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or
                                Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                    gCONCEPTOS("41A").Total += 100
                End If
                If Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or
                    Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                    gCONCEPTOS("41A").Total += 150
                End If
                If Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or
                    Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or
                    Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or
                    Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or
                    Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or
                    Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                    gCONCEPTOS("41A").Total += 80
                End If
            End If
            ' 53E copies the final 41A amount after the bonuses. PGR1 is a running sum, so each
            ' call adds 41A's total to it once more. The whole amount is taxable.
            gCONCEPTOS("53E").Total = gCONCEPTOS("41A").Total
            gCONCEPTOS("PGR1").Total += gCONCEPTOS("41A").Total
            gCONCEPTOS("41A").Exento = 0
            gCONCEPTOS("41A").Gravado = gCONCEPTOS("41A").Total - gCONCEPTOS("41A").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured value uses Cap1. Otherwise, only company 005 at branch 005 copies 40B's captured
    ''' Cap1 rather than its Total. For every other worker, Total keeps its prior value.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41B_ASISTENCIA_PERFECTA_
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If gCONCEPTOS("41B").Capturado Then
                gCONCEPTOS("41B").Total = gCONCEPTOS("41B").Cap1
            Else
                If oTRABAJADOR.ClaveCompania.Trim = "005" And oTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    gCONCEPTOS("41B").Total = gCONCEPTOS("40B").Cap1
                End If
            End If
            gCONCEPTOS("PGR1").Total += gCONCEPTOS("41B").Total
            gCONCEPTOS("41B").Exento = 0
            gCONCEPTOS("41B").Gravado = gCONCEPTOS("41B").Total - gCONCEPTOS("41B").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is a number of days multiplied by the daily salary. For example, 2 days at
    ''' 350 gives 700. The result is mirrored into 40B as a fully taxable amount.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41C_PREMIO_ASISTENCIA_CC_
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If gCONCEPTOS("41C").Capturado Then
                gCONCEPTOS("41C").Total = gCONCEPTOS("41C").Cap1 * oTRABAJADOR.SueldoDiario
                gCONCEPTOS("40B").Total = gCONCEPTOS("41C").Total
                gCONCEPTOS("40B").Exento = 0
                gCONCEPTOS("40B").Gravado = gCONCEPTOS("40B").Total - gCONCEPTOS("40B").Exento
            Else
                ' CategoriaFactor is compared untrimmed, while the other keys are trimmed. All
                ' conditions must hold: company 002, category S, worker type SNA or SPA, and
                ' department 304 or 1022.
                If oTRABAJADOR.ClaveCompania.Trim = "002" And oTRABAJADOR.CategoriaFactor = "S" _
                And (oTRABAJADOR.TipoTrabajador.Trim = "SNA" Or oTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                    (oTRABAJADOR.ClaveDepartamento.Trim = "304" Or oTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                    ' The award starts as one day's salary and is lost if DAUS differs from DIASO
                    ' or if DIASR is nonzero. For example, DAUS 1, DIASO 1 and DIASR 0 keep the
                    ' day's pay; DAUS 2 with DIASO 1 gives 0.
                    gCONCEPTOS("41C").Total = oTRABAJADOR.SueldoDiario
                    Dim difOrdxSeptimo As Double = gCONCEPTOS("DAUS").Total - gCONCEPTOS("DIASO").Total
                    If difOrdxSeptimo <> 0 Or gCONCEPTOS("DIASR").Total <> 0 Then
                        gCONCEPTOS("41C").Total = 0
                    End If
                    gCONCEPTOS("40B").Total = gCONCEPTOS("41C").Total
                    gCONCEPTOS("40B").Exento = 0
                    gCONCEPTOS("40B").Gravado = gCONCEPTOS("40B").Total - gCONCEPTOS("40B").Exento
                End If
            End If
            gCONCEPTOS("PGR1").Total += gCONCEPTOS("41C").Total
            gCONCEPTOS("41C").Exento = 0
            gCONCEPTOS("41C").Gravado = gCONCEPTOS("41C").Total - gCONCEPTOS("41C").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total. Otherwise the existing Total is kept. Either way it is added
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41D_PREMIO_PRODUCTIVIDAD_
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gCONCEPTOS("41D").Capturado Then gCONCEPTOS("41D").Total = gCONCEPTOS("41D").Cap1
            gCONCEPTOS("PGR1").Total += gCONCEPTOS("41D").Total
            gCONCEPTOS("41D").Exento = 0
            gCONCEPTOS("41D").Gravado = gCONCEPTOS("41D").Total - gCONCEPTOS("41D").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 41D: a captured Cap1 or the prior Total is added to PGR1 and
    ''' marked fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41E_PRODUCTIVIDAD_VENTAS_
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gCONCEPTOS("41E").Capturado Then gCONCEPTOS("41E").Total = gCONCEPTOS("41E").Cap1
            gCONCEPTOS("PGR1").Total += gCONCEPTOS("41E").Total
            gCONCEPTOS("41E").Exento = 0
            gCONCEPTOS("41E").Gravado = gCONCEPTOS("41E").Total - gCONCEPTOS("41E").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEDUCCION"

#Region "FONDO_AHORRO"
    ''' <summary>
    ''' Savings-fund amount with a taxable ceiling and an exempt ceiling. MOD_CALCULO "F" removes
    ''' vacation days from the calculation and clears the concept unless it is marked IsFiniquito. A
    ''' captured amount is taken as fully exempt. Otherwise the amount is computed from days and
    ''' salary, capped at the prorated ceiling, and split between exempt and taxable.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) 'Implements I_FORMULARIO.p_42_FondoAhorro
        Dim difOrdxSeptimo, difSeptimoXvac, salarioMensual, exento, gravable, base, bases As Double
        Dim diasPeriodo As Integer
        Dim topeDisfrutado, faporcen, importeCapturado As Double
        Dim baseAhorro, baseDisfrutada, baseVencida As Double
        baseDisfrutada = 0
        baseVencida = 0
        Try
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' Both bases are daily values: UMA when the concept's flag is set, otherwise the DF
            ' minimum wage. AplicaUma is compared with the string "SI", while Exento_UMA is used
            ' directly as a flag.
            bases = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim topeExento As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            difSeptimoXvac = gCONCEPTOS("DVAC").Total
            If MOD_CALCULO = "F" Then difSeptimoXvac = 0
            ' The monthly ceiling is 13% of ten times a 30-day month, prorated by days paid. For
            ' example, a base of 100 gives 3900 a month, or 130 a day; with 15 days counted, the
            ' ceiling is 1950.
            gravable = bases * 30 * 10 * 0.13
            gravable = (gravable / 30) * (gCONCEPTOS("DNOM").Total + difSeptimoXvac + gCONCEPTOS("SEPD").Total + gCONCEPTOS("DPEND").Total + gCONCEPTOS("DIASO").Total)
            ' The exempt room is the same monthly formula applied to the exempt base, minus the
            ' EX42 amount already accumulated this month, and never goes below zero. For example,
            ' 3900 minus 2000 already exempted leaves 1900.
            exento = topeExento * 30 * 10 * 0.13
            exento = exento - gANUALES("EX42").AcumuladoMensual
            exento = IIf(exento <= 0, 0, exento)

            diasPeriodo = oPERIODO.Dias
            ' On this path the concept stays fully exempt: no ceiling is applied, and PSGR
            ' receives nothing at the addition further below.
            If mCONCEPTOS("42").Capturado Then
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    base = mCONCEPTOS("42").Total
                Else
                    base = 0
                    mCONCEPTOS("42").Total = base
                End If
                ' For settlement runs, a concept not flagged IsFiniquito is cleared and marked
                ' uncaptured, so it contributes 0.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    base = 0
                    mCONCEPTOS("42").Cap1 = base
                    mCONCEPTOS("42").Cap2 = base
                    mCONCEPTOS("42").Cap3 = base
                    mCONCEPTOS("42").Total = base
                    mCONCEPTOS("42").Capturado = False
                End If
                gCONCEPTOS("42").Exento = base
            Else
                ' The excluded lists must have commas at both ends to match. For example,
                ' ",304,1022," matches department 304 but not 30. An early exit leaves 42, EX42
                ' and PSGR as they were.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & oTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                baseAhorro = gCONCEPTOS("DVIG").Total + difSeptimoXvac + gCONCEPTOS("SEPD").Total + gCONCEPTOS("DPEND").Total
                ' Days saved equal DVIG plus days enjoyed (vacation, DIASC, DPEND, SEPD) minus
                ' days owed (DAUS less DIASO), floored at 0. For example, DVIG 15, DAUS 2 and
                ' DIASO 0 give 13 days.
                baseDisfrutada = difSeptimoXvac + gCONCEPTOS("DIASC").Total + gCONCEPTOS("DPEND").Total + gCONCEPTOS("SEPD").Total
                baseVencida = gCONCEPTOS("DAUS").Total - gCONCEPTOS("DIASO").Total
                baseAhorro = gCONCEPTOS("DVIG").Total + baseDisfrutada - baseVencida
                If baseAhorro <= 0 Then baseAhorro = 0

                ' Worker types starting with S use the FondoAhorroSp rate, and all others use
                ' FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    faporcen = gPARAMS02.FondoAhorroSp
                Else
                    faporcen = gPARAMS02.FondoAhorroCp
                End If
                ' The amount is daily salary times days times the rate. For example, 400 times 13
                ' times a rate of 0.10 gives 520. Cap1 keeps the day count used.
                base = oTRABAJADOR.SueldoDiario * baseAhorro * faporcen

                gCONCEPTOS("42").Cap1 = baseAhorro
                gCONCEPTOS("42").Total = base

                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    base = 0
                    mCONCEPTOS("42").Cap1 = base
                    mCONCEPTOS("42").Cap2 = base
                    mCONCEPTOS("42").Cap3 = base
                    mCONCEPTOS("42").Total = base
                    mCONCEPTOS("42").Capturado = False
                End If
                ' Total was set before this cap, but it is reassigned after the If block, so the
                ' final Total is the smaller of the computed amount and the ceiling. The exempt
                ' part is then the smaller of that amount and the remaining exempt room. For
                ' example, 1950 against 1900 of room gives 1900 exempt and 50 taxable.
                If base > gravable Then base = gravable
                If base > exento Then
                    gCONCEPTOS("42").Exento = exento
                Else
                    gCONCEPTOS("42").Exento = base
                End If
            End If
            ' EX42 mirrors the exempt part, and PSGR receives only the taxable excess (Total minus
            ' exempt).
            gCONCEPTOS("42").Total = base
            gCONCEPTOS("EX42").Total = gCONCEPTOS("42").Exento
            gCONCEPTOS("PSGR").Total += gCONCEPTOS("42").Total - gCONCEPTOS("EX42").Total

            ' Payroll type 6 zeroes the concept after PSGR has already been increased, and that
            ' increase is not reversed here.
            If oPERIODO.TipoNomina = 6 Then
                gCONCEPTOS("42").Total = 0
                gCONCEPTOS("EX42").Total = 0
                gCONCEPTOS("42").Exento = 0
                gCONCEPTOS("42").Gravado = 0
            End If

            ' The worker key has its quotes doubled so it stays a valid literal inside the
            ' DataTable.Select filter. A DBNull or missing row counts as not flagged. With Option
            ' Strict Off, the column value is converted to Boolean implicitly.
            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                Dim dtDatosExtra As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(oTRABAJADOR.Clave.Trim, "'", "''") & "'")
                Dim isConsejero As Boolean = False
                If dtDatosExtra.Length > 0 Then
                    isConsejero = IIf(IsDBNull(dtDatosExtra(0)("COMP_EJECUTIVA")) = False, dtDatosExtra(0)("COMP_EJECUTIVA"), False)
                End If
                ' For flagged workers in company 001, a positive concept 13 is reduced by the
                ' final fund amount and becomes fully taxable.
                If isConsejero Then
                    If gCONCEPTOS("13").Total > 0 Then
                        gCONCEPTOS("13").Total -= gCONCEPTOS("42").Total
                        gCONCEPTOS("13").Exento = 0
                        gCONCEPTOS("13").Gravado = gCONCEPTOS("13").Total - gCONCEPTOS("13").Exento
                    End If
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount takes the first nonzero value among Cap1, Cap2 and Cap3, or 0 if all are
    ''' zero. An uncaptured Total is left as is. Exento and Gravado are always zeroed, and no
    ''' accumulator is touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_42A_InteresesFondoAhorro
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("42A")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            End If

            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = 0
        Catch ex As System.Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 43, the same entry that p_43_LiquidacionFondoAhorroTrabajador sets, so
    ''' whichever runs later determines its Total. Here the amount is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_43_ValesGasolina_
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gCONCEPTOS("43").Capturado Then gCONCEPTOS("43").Total = gCONCEPTOS("43").Cap1
            gCONCEPTOS("PGR1").Total += gCONCEPTOS("43").Total
            gCONCEPTOS("43").Exento = 0
            gCONCEPTOS("43").Gravado = gCONCEPTOS("43").Total - gCONCEPTOS("43").Exento
        Catch ex As System.Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount uses the first nonzero Cap value. Otherwise Total comes from balance 54
    ''' when that balance exists, and keeps its prior value when the balance is missing. The result
    ''' is mirrored into EX44 and is entirely exempt.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_44_DevolucionFondoAhorroTrabajador
        Try
            Dim gANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                If mSALDOS("54") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS("54").Saldo
                End If
            End If
            mCONCEPTOS("EX44").Total = oCONCEPTO.Total
            oCONCEPTO.Exento = oCONCEPTO.Total
            oCONCEPTO.Gravado = 0
        Catch ex As System.Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like p_44 but uses balance 54A and mirrors into EX44A. The result is entirely exempt.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_44A_DevolucionFondoAhorroEmpresa
        Try
            Dim gANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                If mSALDOS("54A") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS("54A").Saldo
                End If
            End If
            mCONCEPTOS("EX44A").Total = oCONCEPTO.Total
            oCONCEPTO.Exento = oCONCEPTO.Total
            oCONCEPTO.Gravado = 0
        Catch ex As System.Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, Total is 54's annual accumulation minus half of 71's total, because
    ''' division binds first. For example, 5000 minus 800/2 gives 4600. Exento and Gravado are not
    ''' touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_43_LiquidacionFondoAhorroTrabajador
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("43")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
            End If
        Catch ex As System.Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same 54 and 71 values as the worker-side method, so both produce equal totals when
    ''' neither is captured.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_43A_LiquidacionFondoAhorroEmpresa
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("43A")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
            End If
        Catch ex As System.Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' If captured but all Cap values are zero, Total is left unchanged. Without a capture, Total
    ''' is the sum of 44, 44A and 28. Those three totals are then zeroed in either case, so this
    ''' must run after p_44 and p_44A, and a second uncaptured call yields 0. EX44, EX44A and their
    ''' Exento values are not cleared.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_44Z_LIQFAEMPTRAB_
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gCONCEPTOS("44Z").Capturado Then
                If gCONCEPTOS("44Z").Cap1 <> 0 Then
                    gCONCEPTOS("44Z").Total = gCONCEPTOS("44Z").Cap1
                ElseIf gCONCEPTOS("44Z").Cap2 <> 0 Then
                    gCONCEPTOS("44Z").Total = gCONCEPTOS("44Z").Cap2
                ElseIf gCONCEPTOS("44Z").Cap3 <> 0 Then
                    gCONCEPTOS("44Z").Total = gCONCEPTOS("44Z").Cap3
                End If
            Else
                gCONCEPTOS("44Z").Total = gCONCEPTOS("44").Total + gCONCEPTOS("44A").Total + gCONCEPTOS("28").Total
            End If
            gCONCEPTOS("44").Total = 0
            gCONCEPTOS("44A").Total = 0
            gCONCEPTOS("28").Total = 0
            gCONCEPTOS("44Z").Exento = 0
            gCONCEPTOS("44Z").Gravado = 0
        Catch ex As System.Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region
End Class
