' Computes payroll concept amounts for one worker and period. Each method reads and writes items
' of the concept collection by code. A captured entry (Capturado with Cap1 to Cap3) overrides the
' calculated value, and each method then sets Total, Exento and Gravado. Several methods also add
' into the aggregate items PGR1 or PSGR. Some depend on values other methods leave in the same
' collection: 44Z consumes and zeroes 44, 44A and 28, and 41B and 41C both touch 40B, so the
' calling order matters. Every method traps its own exception and shows it in a message box, so a
' failure leaves whatever was written before it.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports Microsoft.VisualBasic
Imports System.Drawing.Printing

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO

#Region " p_41A_PREMIO_ASISTENCIA_A_"

    ''' <summary>
    ''' When captured, Cap2 wins if it is nonzero, otherwise Cap1. When not captured, Total keeps
    ''' its incoming value before any bonus is added.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' An exception skips the remaining steps. Writes already made to the collection are kept,
        ' and only a message box reports the failure.
        Try

            With mCONCEPTOS
                If (.Item("41A").Capturado) Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' The bonus applies only for trimmed company key "012" in a period flagged as
                ' month end.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then

                    ' Mid is 1-based, so characters 5 to 7 of the trimmed position key are
                    ' compared. For example, "ABCD615X" yields "615" and adds 100. A key shorter
                    ' than 5 characters yields an empty string and matches no group.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If

                End If

                ' 53E is overwritten with the final 41A total, but PGR1 is accumulated, so running
                ' this method twice on the same collection adds 41A to PGR1 twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                ' Exento is forced to zero, so the whole total ends up gravado.
                .Item("41A").Exento = 0

                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

#End Region
#Region " p_41B_ASISTENCIA_PERFECTA_"

    ''' <summary>
    ''' A captured value uses Cap1 only. Without capture, only company "005" with branch "005" gets
    ''' a value, copied from 40B's Cap1 rather than its Total. Other workers keep the incoming 41B
    ''' total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If (.Item("41B").Capturado) Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                ' PGR1 is accumulated with 41B's total, so repeated calls add it again.
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " p_41C_PREMIO_ASISTENCIA_CC_ "

    ''' <summary>
    ''' A captured Cap1 is a count of daily wages. For example, Cap1 = 2 and SueldoDiario = 350
    ''' gives 700. That amount is also copied into 40B as fully gravado, overwriting any earlier 40B
    ''' total.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    'retira la asistencia si no trabaja los 7 días
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") _
                    Then
                        'tiene 2 datos el tipo de trabajador
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' For example, DAUS 1 and DIASO 1 give difa 0. If DIASR is also 0, one
                        ' daily wage is kept. Any nonzero difference or any DIASR value drops the
                        ' amount to zero.
                        Dim difa As Double = (.Item("DAUS").Total - (.Item("DIASO").Total))
                        If difa <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                ' Both branches fall through here, so PGR1 receives 41C whether it was captured,
                ' calculated or left as it was.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " p_41D_PREMIO_PRODUCTIVIDAD_"

    ''' <summary>
    ''' Only a capture changes the total, taken from Cap1. Otherwise the incoming total is reused,
    ''' added to PGR1 and marked fully gravado.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " p_41E_PRODUCTIVIDAD_VENTAS_ "

    ''' <summary>
    ''' Same pattern as 41D: a Cap1 capture sets the total, the total is added to PGR1, and it is
    ''' entirely gravado.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "p_42_FondoAhorro"

    ''' <summary>
    ''' There are two paths. A captured amount is taken as given and made fully exempt. Otherwise
    ''' the amount is days times daily wage times a percentage, capped by a ceiling prorated to the
    ''' paid days, and its exempt part is limited by what remains of a monthly exempt ceiling. Mode
    ''' "F" (MOD_CALCULO) drops vacation days and zeroes the concept unless it carries IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Dim dblSUELDo As Double
        Dim dblSUELDo_EXE As Double
        Dim dblTopeFA As Double

        Dim dblDIAS_FA As Double
        Dim intDIAS_PERIODO As Int32

        Dim dblMONTO_EMPRESA As Double
        Dim dblVacaciones As Double
        Dim dblDIAS_BASEAP, dblDIAS_FaGravado As Double

        Dim dblEXE As Double
        Dim dblDAUS As Double

        Dim dblPorcentaje As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' AplicaUma chooses the base for the ceiling, and Exento_UMA independently
                        ' chooses the base for the exempt limit. Each is either UMA_Diario or
                        ' SalarioMinimoDf from gPARAMS02.
                        dblSUELDo = CDbl(IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        dblSUELDo_EXE = CDbl(IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        Dim rowBONO As DataRow()
                        Dim tieneBONO As Boolean

                        dblVacaciones = .Item("DVAC").Total

                        ' In mode "F", vacation days count neither toward the prorated ceiling nor
                        ' toward the days the fund is paid on.
                        If MOD_CALCULO = "F" Then
                            dblVacaciones = 0
                        End If

                        ' The monthly ceiling equals the base times 39. For example, a base of 100
                        ' gives 3900.
                        dblTopeFA = dblSUELDo * 30 * 10 * 0.13

                        ' The ceiling is prorated per day and multiplied by the paid-day counts.
                        ' For example, 3900 / 30 = 130 per day, and 15 days gives 1950.
                        dblTopeFA = (dblTopeFA / 30) * (.Item("DNOM").Total + dblVacaciones + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' The exempt limit uses the same 39-times formula with the exempt base.
                        ' The EX42 amount already accumulated for the month is subtracted. For
                        ' example, 3900 - 3000 leaves 900, and a negative result is floored to 0.
                        dblEXE = dblSUELDo_EXE * 30 * 10 * 0.13
                        dblEXE = dblEXE - mANUALES("EX42").AcumuladoMensual

                        dblEXE = IIf(dblEXE <= 0, 0, dblEXE)

                        intDIAS_PERIODO = mPERIODO.Dias

                        'INICIA NO PAGAR F.A.
                        If (mCONCEPTOS("42").Capturado) Then
                            ' Only Cap1 is read in the captured path. A zero Cap1 yields zero even
                            ' if Cap2 or Cap3 hold values.
                            If mCONCEPTOS("42").Cap1 <> 0 Then
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                dblMONTO_EMPRESA = mCONCEPTOS("42").Total
                            Else
                                dblMONTO_EMPRESA = 0
                                mCONCEPTOS("42").Total = dblMONTO_EMPRESA
                            End If

                            ' Outside a settlement-flagged concept, mode "F" zeroes all captures
                            ' and clears Capturado, so the captured amount is discarded for this
                            ' run.
                            If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                                dblMONTO_EMPRESA = 0
                                mCONCEPTOS("42").Cap1 = dblMONTO_EMPRESA
                                mCONCEPTOS("42").Cap2 = dblMONTO_EMPRESA
                                mCONCEPTOS("42").Cap3 = dblMONTO_EMPRESA
                                mCONCEPTOS("42").Total = dblMONTO_EMPRESA
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' A captured amount is exempt in full, and neither the ceiling nor the
                            ' remaining exempt limit is applied to it.
                            .Item("42").Exento = dblMONTO_EMPRESA

                        Else


                            ' The parameter list is matched with the key wrapped in commas. For
                            ' example, ",304," is found in ",101,304,". A match jumps to FINAL
                            ' past End Try, skipping every later write, so 42, EX42 and PSGR keep
                            ' their incoming values.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                GoTo FINAL
                            End If

                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                GoTo FINAL
                            End If

                            dblDIAS_BASEAP = .Item("DVIG").Total + dblVacaciones + .Item("SEPD").Total + .Item("DPEND").Total
                            ' The fund days are DVIG plus vacation, DIASC, DPEND and SEPD, less
                            ' DAUS minus DIASO. For example, DVIG 15 with DAUS 2 and the rest 0
                            ' gives 13 days. A negative result is floored to 0.
                            dblDIAS_FaGravado = dblVacaciones + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            dblDAUS = .Item("DAUS").Total - .Item("DIASO").Total

                            dblDIAS_FA = .Item("DVIG").Total + dblDIAS_FaGravado - dblDAUS

                            If dblDIAS_FA <= 0 Then
                                dblDIAS_FA = 0
                            End If


                            ' The first character of the trimmed worker type selects the
                            ' percentage: "S" uses FondoAhorroSp, and anything else, including an
                            ' empty type, uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                dblPorcentaje = gPARAMS02.FondoAhorroSp
                            Else
                                dblPorcentaje = gPARAMS02.FondoAhorroCp
                            End If

                            ' For example, wage 400 × 13 days × 0.1 gives 520.
                            dblMONTO_EMPRESA = mTRABAJADOR.SueldoDiario * dblDIAS_FA * dblPorcentaje

                            ' Cap1 records the computed days. The Total written here is the
                            ' uncapped amount, and it is replaced further down with the capped
                            ' value.
                            .Item("42").Cap1 = dblDIAS_FA
                            .Item("42").Total = dblMONTO_EMPRESA


                            If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                                dblMONTO_EMPRESA = 0
                                mCONCEPTOS("42").Cap1 = dblMONTO_EMPRESA
                                mCONCEPTOS("42").Cap2 = dblMONTO_EMPRESA
                                mCONCEPTOS("42").Cap3 = dblMONTO_EMPRESA
                                mCONCEPTOS("42").Total = dblMONTO_EMPRESA
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' The amount is capped at the prorated ceiling after the Total above
                            ' was set, so only the later assignment reflects the cap.
                            If dblMONTO_EMPRESA > dblTopeFA Then
                                dblMONTO_EMPRESA = (dblTopeFA)
                            End If

                            ' Exento is the smaller of the amount and the remaining exempt limit.
                            ' For example, 520 against 900 is fully exempt, while 520 against 300
                            ' leaves 300 exempt and 220 as the taxable remainder.
                            If dblMONTO_EMPRESA > dblEXE Then
                                .Item("42").Exento = dblEXE
                            Else
                                .Item("42").Exento = dblMONTO_EMPRESA
                            End If
                        End If


                        ' Both paths meet here, so Total holds the captured amount or the capped
                        ' calculated one.
                        .Item("42").Total = dblMONTO_EMPRESA

                        .Item("EX42").Total = .Item("42").Exento

                        ' Only the non-exempt part is accumulated into PSGR. For example, 520 -
                        ' 300 adds 220.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)


                        ' For payroll type 6, the concept and its exempt mirror are cleared after
                        ' PSGR has already received its share. That share is not reversed here.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            ' Single quotes in the worker key are doubled so the DataTable.Select
                            ' filter stays a valid string literal.
                            rowBONO = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            tieneBONO = False

                            If rowBONO.Length > 0 Then
                                ' Only the first matching row is read, and a DBNull flag counts as
                                ' False.
                                tieneBONO = IIf(Not IsDBNull(rowBONO(0).Item("COMP_EJECUTIVA")), rowBONO(0).Item("COMP_EJECUTIVA"), False)
                            End If

                            ' When flagged, a positive concept 13 is reduced by the fund amount
                            ' and made fully gravado. For example, 2000 - 520 leaves 1480. Concept
                            ' 13 therefore has to be computed before this method runs.
                            If tieneBONO Then
                                If .Item("13").Total > 0 Then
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
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

' Target of the GoTo jumps for excluded departments and positions. Nothing after the jump point
' runs on those paths.
FINAL:

    End Function

#End Region

#Region " p_42A_InteresesFondoAhorro "

    ''' <summary>
    ''' A capture takes the first nonzero of Cap1, Cap2, Cap3, or 0 when all are zero. Without
    ''' capture the incoming total is kept. Exento and Gravado are always zeroed, and nothing is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim blnCapturado As Boolean

        Try

            With mCONCEPTOS("42A")

                blnCapturado = .Capturado

                If (blnCapturado) Then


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

                .Exento = 0

                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try


    End Function

#End Region

#Region " p_43_ValesGasolina_ "

    ''' <summary>
    ''' A Cap1 capture replaces the total. The result is added to PGR1 and treated as fully gravado.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region " p_44_DevolucionFondoAhorroTrabajador "
    ''' <summary>
    ''' A capture uses the first nonzero of Cap1 to Cap3. Otherwise the total is the balance of
    ''' saldo "54" when that balance exists, and the incoming total is kept when it does not. Exento
    ''' and Gravado are both zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mANUALES
                With mCONCEPTOS.Item("44")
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
                    Else
                        If Not mSALDOS.Item("54") Is Nothing Then .Total = mSALDOS.Item("54").Saldo
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function

#End Region
#Region " p_44A_DevolucionFondoAhorroEmpresa "
    ''' <summary>
    ''' Same logic as 44 but reads saldo "54A". The result feeds 44Z, which adds this total and then
    ''' zeroes it.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mANUALES
                With mCONCEPTOS.Item("44A")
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
                    Else
                        If Not mSALDOS.Item("54A") Is Nothing Then .Total = mSALDOS.Item("54A").Saldo
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
#End Region
#Region " p_43_LiquidacionFondoAhorroTrabajador "
    ''' <summary>
    ''' Writes concept "43". A capture takes the first nonzero of Cap1 to Cap3. Otherwise the total
    ''' is the annual accumulation of 54 minus half of 71's total, for example 10000 - 3000 / 2 =
    ''' 8500. Exento and Gravado are not changed here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43")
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
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function
#End Region
#Region " p_43A_LiquidacionFondoAhorroEmpresa "
    ''' <summary>
    ''' Uses the same base as the previous method, the annual accumulation of 54 less half of 71's
    ''' total, but writes concept "43A". Its Exento and Gravado are likewise left unchanged.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43A")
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
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function
#End Region
#Region " p_44Z_LIQFAEMPTRAB_ "

    ''' <summary>
    ''' A capture takes the first nonzero of Cap1 to Cap3, and when all three are zero the total
    ''' keeps its prior value. Without capture, the total is 44 + 44A + 28, for example 5000 + 5000
    ''' + 200 = 10200.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source totals are zeroed so the combined amount appears only under 44Z. This
                ' method must therefore run after 44, 44A and whatever sets 28, or their amounts
                ' are lost.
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
End Namespace
