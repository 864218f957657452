' Computes one worker's payroll concepts for one period by writing into a shared concept
' collection keyed by code. Each function takes the captured amounts (Cap1 to Cap3) when the
' concept is flagged Capturado, and otherwise applies its own company, department or position
' rules. Results go into Total, Exento and Gravado, and the running sums PGR1 and EXEN are
' increased with +=, so each function must run only once per calculation. Call order matters: 41B
' reads 40B, 41C overwrites 40B, and 44Z consumes and then zeroes 44, 44A and 28. The functions
' return no value, and any exception is shown in a message box, so the partial writes made before
' it stay in place.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LORVAVEX.DATOS.INFORMIX

Partial Public Class CLS_RENBERO : Implements I_FORMULARIO

' ========================================================================================
'                               P_41A__PREMIO_ASISTENCIA A
' ========================================================================================

Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

    ' Every concept lookup below sits inside this Try, so an exception stops the function and the
    ' message box shows the function's name.
    Try
        With mCONCEPTOS
            ' ===== CALCULA CONCEPTO ===== 

            If .Item("41A").Capturado = True Then
                ' When captured, a nonzero Cap2 overrides Cap1. For example, Cap1 = 500 and Cap2 =
                ' 650 gives a Total of 650, while Cap2 = 0 falls back to Cap1.
                If .Item("41A").Cap2 <> 0 Then
                    .Item("41A").Total = .Item("41A").Cap2
                Else
                    .Item("41A").Total = .Item("41A").Cap1
                End If
            End If
            ' At month-end for company "012", a fixed amount is added on top of Total whether or
            ' not the concept was captured. If it was not captured, the amount is added to
            ' whatever Total already held.
            If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                ' Characters 5 to 7 of the trimmed position key choose the amount. For example, a
                ' key "ABCD610X" gives "610" and adds 150. The three code groups share no code, so
                ' at most one bonus applies.
                If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                    .Item("41A").Total += 100
                End If
                If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                    .Item("41A").Total += 150
                End If
                If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" _
                Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                    .Item("41A").Total += 80
                End If
            End If
            ' Concept 53E is overwritten with the final 41A amount, bonuses included. PGR1, on the
            ' next line, accumulates instead, so running this function twice would double-count
            ' 41A in PGR1.
            .Item("53E").Total = .Item("41A").Total
            .Item("PGR1").Total += .Item("41A").Total
            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Item("41A").Exento = 0
            ' Exento is zero, so the whole amount is taxable.
            .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
    End Try

End Function


' ========================================================================================
'                               P_41B_ASISTENCIA PERFECTA
' ========================================================================================

Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

    Try
        With mCONCEPTOS
            ' ===== CALCULA CONCEPTO ===== 
            If .Item("41B").Capturado = True Then
                .Item("41B").Total = .Item("41B").Cap1
            Else
                ' When not captured, only branch "005" of company "005" gets an amount, copied
                ' from concept 40B's Cap1. Every other worker keeps the Total that 41B already
                ' had.
                If (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If
            End If
            ' 41B is fully taxable and is added to the PGR1 running sum.
            .Item("PGR1").Total += .Item("41B").Total
            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Item("41B").Exento = 0
            .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
    End Try

End Function


' ========================================================================================
'                               P_41C_PREMIO_ASISTENCIA_CC
' ========================================================================================

Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    Dim DIFERENCIA As Double
    Try
        With mCONCEPTOS
            ' ===== CALCULA CONCEPTO ===== 
            If .Item("41C").Capturado = True Then
                ' Cap1 is a number of days paid at the daily salary. For example, Cap1 = 2 with
                ' SueldoDiario = 300 gives 600. That amount is copied into 40B as fully taxable.
                .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                .Item("40B").Total = .Item("41C").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            Else
                ' The automatic award applies only to company "002", category factor "S", worker
                ' type SNA or SPA, and department 304 or 1022. For everyone else, neither 41C nor
                ' 40B is changed.
                If mTRABAJADOR.ClaveCompania.Trim = "002" And _
                            mTRABAJADOR.CategoriaFactor = "S" And _
                            (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And _
                            (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    ' The award is one day's salary.
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario

                    ' DAUS minus DIASO must be zero, and DIASR must be zero, for the award to
                    ' stand. For example, DAUS = 1 and DIASO = 0 gives a difference of 1, so the
                    ' award drops to 0.
                    DIFERENCIA = .Item("DAUS").Total - .Item("DIASO").Total

                    If DIFERENCIA <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If
                    ' 40B mirrors the final 41C amount, even when it is zero, so any earlier 40B
                    ' value is replaced for qualifying workers.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
            End If
            ' PGR1 gets the 41C amount but not the 40B copy.
            .Item("PGR1").Total += .Item("41C").Total
            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Item("41C").Exento = 0
            .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
        End With
    Catch ex As Exception
        MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
    End Try

End Function

' ========================================================================================
'                               P_41D_PREMIO_PRODUCTIVIDAD_
' ========================================================================================
Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

    Try
        With mCONCEPTOS
            ' ===== CALCULA CONCEPTO ===== 
            If .Item("41D").Capturado = True Then
                ' When not captured, Total is left as it was. The concept only adds its amount to
                ' PGR1 and is fully taxable.
                .Item("41D").Total = .Item("41D").Cap1
            End If
            .Item("PGR1").Total += .Item("41D").Total
            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Item("41D").Exento = 0
            .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
    End Try

End Function

' ========================================================================================
'                              P_41E_PRODUCTIVIDAD_VENTAS_
' =========================================================================================
Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

    Try
        With mCONCEPTOS
            ' ===== CALCULA CONCEPTO ===== 
            If .Item("41E").Capturado = True Then
                ' Same pattern as 41D: Cap1 when captured, otherwise the existing Total, added to
                ' PGR1 and fully taxed.
                .Item("41E").Total = .Item("41E").Cap1
            End If
            .Item("PGR1").Total += .Item("41E").Total
            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Item("41E").Exento = 0
            .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
    End Try

End Function

' ========================================================================================
'                                    P_42_Fondo_de_Ahorro
'                                   SE CONSIDERA TODO POR DIAS
' ========================================================================================
Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
    Dim DIAS_AGUINALDO As Integer
    Dim ES_EJECUTIVA As Boolean
    Dim DAUS As Double = 0
    Dim CONCEPTO42 As Double

    Try
        With mPERIODO
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DIAS_NOMINA As Double
                    Dim DIAS_CALCULO As Double = 0
                    ' The cap is built from the zone minimum wage in gPARAMS02, not from the
                    ' worker's salary.
                    Dim SUELDO_TRABAJADOR As Double = gPARAMS02.SalarioMinimoZona
                    Dim DIAS_VACACIONES As Double = .Item("DVAC").Total

                    ' In finiquito mode ("F"), vacation days are left out of both the cap and the
                    ' day count.
                    If MOD_CALCULO = "F" Then DIAS_VACACIONES = 0

                    ' The cap works out to minimum wage × 1.3 per counted day. For example, a
                    ' minimum wage of 100 gives 100×30×10×0.13 = 3900, then 3900/30 = 130 per day,
                    ' and 15 days (DNOM + DVAC + SEPD + DPEND + DIASO) gives 1950.
                    Dim VARFOAHO As Double = SUELDO_TRABAJADOR * 30 * 10 * 0.13
                    VARFOAHO = (VARFOAHO / 30) * (.Item("DNOM").Total + DIAS_VACACIONES + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)


                    DIAS_AGUINALDO = mPERIODO.Dias
                    'Verificar si es Capturado
                    If mCONCEPTOS.Item("42").Capturado = True Then        'Lo toma como Capturado
                        ' A captured Cap1 of zero yields a zero fund. Cap2 and Cap3 are not
                        ' consulted here.
                        If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                            mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            CONCEPTO42 = mCONCEPTOS.Item("42").Total
                        Else
                            CONCEPTO42 = 0
                            mCONCEPTOS.Item("42").Total = CONCEPTO42
                        End If
                        ' In finiquito mode, a concept whose IsFiniquito is 0 is wiped: all
                        ' captures and the Total are cleared, and the concept is unflagged as
                        ' captured.
                        If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                            CONCEPTO42 = 0
                            mCONCEPTOS.Item("42").Cap1 = CONCEPTO42
                            mCONCEPTOS.Item("42").Cap2 = CONCEPTO42
                            mCONCEPTOS.Item("42").Cap3 = CONCEPTO42
                            mCONCEPTOS.Item("42").Total = CONCEPTO42
                            mCONCEPTOS.Item("42").Capturado = False
                        End If
                        .Item("42").Exento = CONCEPTO42
                        ' These Exento and Gravado values are replaced again after the branch,
                        ' where the whole amount becomes exempt.
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    Else
                        'Verificar si el depto. no paga Fondo de Ahorro
                        If (InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",")) Then Exit Function

                        'Verificar si el puesto no paga Fondo de Ahorro
                        If (InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",")) Then Exit Function


                        DIAS_NOMINA = .Item("DVIG").Total + DIAS_VACACIONES + .Item("SEPD").Total + .Item("DPEND").Total

                        'Si estuvo de baja y se dio de alta, solo toma en cuenta Dias Posteriores a la recontratacion
                        DIAS_CALCULO = DIAS_VACACIONES + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                        ' Days in DAUS beyond those in DIASO are subtracted from the vigente days.
                        DAUS = .Item("DAUS").Total - .Item("DIASO").Total             'Para calcular Fondo de Ahorro Prima por Antiguedad

                        ' For example, DVIG = 15, vacation 0, DIASC 0, DPEND 0, SEPD 0, DAUS 2 and
                        ' DIASO 0 gives 13 days. Any negative result is clamped to 0 on the next
                        ' line.
                        DIAS_NOMINA = .Item("DVIG").Total + DIAS_CALCULO - DAUS

                        If DIAS_NOMINA <= 0 Then DIAS_NOMINA = 0

                        Dim VARFAPORC As Double
                        ' The rate depends on the first letter of the trimmed worker type: "S"
                        ' uses FondoAhorroSp, and anything else, including an empty type, uses
                        ' FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            VARFAPORC = gPARAMS02.FondoAhorroSp
                        Else
                            VARFAPORC = gPARAMS02.FondoAhorroCp
                        End If
                        ' The fund is daily salary × days × rate. For example, 300 × 13 × 0.13
                        ' gives 507. The day count is stored in Cap1 so it can be seen next to the
                        ' amount.
                        CONCEPTO42 = (mTRABAJADOR.SueldoDiario * DIAS_NOMINA * VARFAPORC)

                        .Item("42").Cap1 = DIAS_NOMINA
                        .Item("42").Total = CONCEPTO42
                        If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                            CONCEPTO42 = 0
                            mCONCEPTOS.Item("42").Cap1 = CONCEPTO42
                            mCONCEPTOS.Item("42").Cap2 = CONCEPTO42
                            mCONCEPTOS.Item("42").Cap3 = CONCEPTO42
                            mCONCEPTOS.Item("42").Total = CONCEPTO42
                            mCONCEPTOS.Item("42").Capturado = False
                        End If

                        ' Only the computed amount is capped, and captured amounts are not. With
                        ' the 1950 cap above, a computed 2100 becomes 1950. Total was set before
                        ' the cap and is reassigned below.
                        If CONCEPTO42 > VARFOAHO Then CONCEPTO42 = VARFOAHO
                    End If

                    ' Whichever branch ran, the fund is treated as fully exempt: EX42 mirrors it
                    ' and it is added to the EXEN running sum.
                    .Item("42").Total = CONCEPTO42
                    .Item("EX42").Total = CONCEPTO42
                    .Item("EXEN").Total += .Item("EX42").Total
                    .Item("42").Exento = CONCEPTO42
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento


                    'EN CASO DE SER FINIQUITO o LIQUIDACION(6), NO DEBE APARECER
                    'EN NOMINAS NORMALES
                    If mPERIODO.TipoNomina = 6 Then
                        ' Payroll type 6 takes the fund amount back out of the exempt total
                        ' and then zeroes concept 42 and EX42.
                        .Item("EXEN").Total -= .Item("EX42").Total
                        ' Only concept 42 and EX42 are cleared. 42's Cap1, holding the day count,
                        ' is left as it was.
                        .Item("42").Total = 0
                        .Item("EX42").Total = 0
                        .Item("42").Exento = 0
                        .Item("42").Gravado = 0
                    End If


                    'Modificaciones para comp. ejecutiva
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                        ' DataTable.Select expression literals are single-quoted, so any quote
                        ' inside the worker key is doubled to keep the filter valid.
                        Dim dtDatosExt() As System.Data.DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        ES_EJECUTIVA = False
                        If dtDatosExt.Length > 0 Then
                            ' Only the first matching row is used, and a DBNull flag counts as not
                            ' executive.
                            ES_EJECUTIVA = IIf(IsDBNull(dtDatosExt(0).Item("COMP_EJECUTIVA")), False, dtDatosExt(0).Item("COMP_EJECUTIVA"))
                        End If

                        If ES_EJECUTIVA Then  'Si es ejecutivo
                            ' For executives with a positive Sunday premium, the final 42 amount
                            ' is subtracted from concept 13, which is then made fully taxable. For
                            ' payroll type 6, 42 is already zero at this point, so 13 is
                            ' unchanged.
                            If .Item("13").Total > 0 Then 'Si tiene prima dominical
                                .Item("13").Total -= .Item("42").Total
                                .Item("13").Exento = 0
                                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                            End If
                        End If
                    End If

                End With
            End With
        End With
        ' Leaves the function before End Function. No return value is ever assigned, so callers
        ' get Nothing and must read the results from the concepts.
        Exit Function

    Catch ex As Exception
        MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)

    End Try

End Function

' ========================================================================================
'                                       P_42A_Intereses_del_Fondo_de_Ahorro
' ========================================================================================
Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    Try
        With mCONCEPTOS.Item("42A")
            ' ===== CALCULA CONCEPTO ===== 
            If .Capturado = True Then
                ' Captures are checked in order, and the first nonzero one among Cap1, Cap2 and
                ' Cap3 wins. For example, Cap1 = 0 and Cap2 = 120 gives 120. When not captured,
                ' Total keeps its prior value.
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
            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Exento = 0
            ' The interest is neither exempt nor taxable here and is not added to PGR1 or EXEN.
            .Gravado = 0
        End With

    Catch ex As Exception
        MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
    End Try

End Function

' ========================================================================================
'                                         P_43_Vales de Gasolina
' ========================================================================================
Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

    Try
        With mCONCEPTOS
            ' ===== CALCULA CONCEPTO ===== 
            If .Item("43").Capturado = True Then
                ' This concept "43" is also written by p_43_LiquidacionFondoAhorroTrabajador, so
                ' whichever of the two runs later sets the Total.
                .Item("43").Total = .Item("43").Cap1
            End If
            .Item("PGR1").Total += .Item("43").Total
            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Item("43").Exento = 0
            .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
    End Try

End Function

''' <summary>
''' Returns the worker's savings fund from the balance stored under key "54".
''' </summary>
Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    Dim ma As CLS_COLLECTION_CONCEPTOS

    Try
        ma = mANUALES
        With mCONCEPTOS.Item("44")
            ' ===== CALCULA CONCEPTO ===== 
            If .Capturado = True Then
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
                ' When not captured, the Total comes from balance "54" in the balances collection.
                ' If that key gives Nothing, the existing Total is kept.
                If mSALDOS.Item("54") IsNot Nothing Then .Total = mSALDOS.Item("54").Saldo
            End If
            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Exento = 0
            ' The returned fund is neither exempt nor taxable here, and it is not added to PGR1.
            .Gravado = 0
        End With

    Catch ex As Exception
        MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
    End Try

End Function

''' <summary>
''' Mirror of the worker refund, reading balance "54A" and writing concept 44A.
''' </summary>
Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    Dim ma As CLS_COLLECTION_CONCEPTOS

    Try
        ma = mANUALES
        With mCONCEPTOS.Item("44A")
            ' ===== CALCULA CONCEPTO ===== 
            If .Capturado = True Then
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
                ' If balance "54A" is missing, 44A keeps its prior Total.
                If mSALDOS.Item("54A") IsNot Nothing Then .Total = mSALDOS.Item("54A").Saldo
            End If
            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Exento = 0
            .Gravado = 0
        End With

    Catch ex As Exception
        MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
    End Try

End Function


''' <summary>
''' Writes concept "43", the same key as the gasoline vouchers function. Only Total is changed here,
''' and Exento and Gravado are left as they were.
''' </summary>
Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    'Descripcion: Se *resta* de la cantidad la PTU del año anterior por condicion que lo pague el IMSS.

    Try
        With mCONCEPTOS.Item("43")
            'Se toma el saldo de la clave 54 (Directamente de la lectura que viene del procedimiento almacenado de Liquidacion de FA)
            'Si no esta capturado, se calcula la Liquidacion (o Devolucion) del Fondo de Ahorro
            If .Capturado = True Then               ' Lo toma como Capturado
                If .Cap1 <> 0 Then              ' Cap1
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then          ' Cap2
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then          ' Cap3
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else                                    'Lo toma como Calculado

                ' Half of concept 71 is taken from the worker part and the other half from the
                ' company part (43A), so together they deduct 71 once. For example, an annual 54
                ' of 10000 and a 71 of 2000 gives 9000.
                .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)

            End If
        End With

    Catch ex As Exception
        MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
    End Try

End Function

''' <summary>
''' Company counterpart of the worker liquidation, writing concept 43A. Only Total is set.
''' </summary>
Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
    'Descripcion: Se *resta* de la cantidad la PTU del año anterior por condicion que lo pague el IMSS.

    Try
        With mCONCEPTOS.Item("43A")
            'Se toma el saldo de la clave 54 (Directamente de la lectura que viene del procedimiento almacenado de Liquidacion de FA)
            'Si no esta capturado, se calcula la Liquidacion (o Devolucion) del Fondo de Ahorro
            If .Capturado = True Then               ' Lo toma como Capturado
                If .Cap1 <> 0 Then               ' Cap1
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then          ' Cap2
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then          ' Cap3
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else                                    'Lo toma como Calculado

                ' The company part starts from concept 54A's annual accumulation, the company
                ' counterpart of the worker part.
                .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)

            End If
        End With

    Catch ex As Exception
        MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
    End Try

End Function

''' <summary>
''' Combines the worker refund, the company refund and concept 28 into one line, so it must run
''' after 44 and 44A are computed.
''' </summary>
Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
    Try
        With mCONCEPTOS
            ' ===== CALCULA CONCEPTO ===== 
            If .Item("44Z").Capturado = True Then
                ' When captured, the first nonzero capture wins. If all three are zero, Total is
                ' left as it was rather than set to zero.
                If .Item("44Z").Cap1 <> 0 Then
                    .Item("44Z").Total = .Item("44Z").Cap1
                ElseIf .Item("44Z").Cap2 <> 0 Then
                    .Item("44Z").Total = .Item("44Z").Cap2
                ElseIf .Item("44Z").Cap3 <> 0 Then
                    .Item("44Z").Total = .Item("44Z").Cap3
                End If
            Else            ' ===== SUMA DE EMPESA Y TRABAJADOR ===== 
                ' For example, 44 = 5000, 44A = 5000 and 28 = 300 gives 10300.
                .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
            End If

            ' The three source concepts are zeroed in both branches so their amounts are not also
            ' reported separately. A second run would therefore compute 44Z as 0.
            .Item("44").Total = 0
            .Item("44A").Total = 0
            .Item("28").Total = 0

            ' ===== SEPARA GRAVADO Y EXENTO ===== 
            .Item("44Z").Exento = 0
            ' The combined amount is neither exempt nor taxable here.
            .Item("44Z").Gravado = 0
        End With

    Catch ex As Exception
        MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
    End Try

End Function
End Class
