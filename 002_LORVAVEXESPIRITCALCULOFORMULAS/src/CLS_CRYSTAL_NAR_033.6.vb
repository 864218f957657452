' Computes the payroll concepts from 41A through 44Z on one shared concept collection that every
' routine changes in place. Each routine either takes the values entered on the concept (Cap1,
' Cap2, Cap3 when Capturado is set) or derives a Total from worker, period, global parameter or
' balance data. It then sets Exento and Gravado, and several routines add into the running totals
' PGR1 or PSGR. Routines read what others wrote: 41B's fallback reads 40B.Cap1, 41C writes 40B,
' and 44Z sums 44, 44A and 28 and then clears them, so call order matters. Each routine catches
' its own exceptions and shows them in a message box, and none sets a return value.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Core = ConsoftCore


Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets 41A from its entered values and can add a fixed extra amount. The result is copied to
    ''' 53E, and the routine adds 41A into PGR1. When 41A is not captured, its Total keeps whatever
    ''' it held on entry, so the extras and PGR1 build on that value.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41A_PREMIO_ASISTENCIA_A_
        Dim mCONCEPTOS_AUX = mCONCEPTOS
        Dim oTRAB = mTRABAJADOR
        Dim oPER = mPERIODO

        Try

            With mCONCEPTOS_AUX

                ' An entered Cap2 takes precedence over Cap1. Cap1 is used only when Cap2 is
                ' exactly zero.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' Checks characters 5 to 7 of the trimmed position key: "ABCD605X" gives "605".
                ' The three code groups don't overlap, so at most one extra applies. The extra
                ' applies only when the company is "012" and the period is flagged as month end.
                If oTRAB.ClaveCompania.Trim = "012" And oPER.IsMesFin Then
                    If Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "605" Or Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "615" _
                        Or Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "610" Or Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "612" Or Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "613" _
                        Or Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "616" Or Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "601" _
                       Or Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "607" Or Mid(oTRAB.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If
                'gravado mensual
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 is added to, not assigned, so each call adds 41A again. All 41A is treated
                ' as taxable because Exento is forced to zero.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
                'fin gravado mensual
            End With
        Catch ex As Exception
            ' Whatever was written to the collection before the exception stays in place. The
            ' message only names the routine that failed.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 41B from Cap1 when captured. Otherwise it fills 41B only for company "005" at branch
    ''' "005", and adds 41B into PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41B_ASISTENCIA_PERFECTA_
        Dim mCONCEPTOS_AUX = mCONCEPTOS
        Dim oTRAB = mTRABAJADOR

        Try

            With mCONCEPTOS_AUX


                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    ' Reads the entered Cap1 of 40B, not its computed Total. When neither
                    ' condition holds, 41B.Total keeps its incoming value.
                    If oTRAB.ClaveCompania.Trim() = "005" And oTRAB.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                'gravado 
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 41C, mirrors the same amount into 40B with zero exempt, and adds 41C into PGR1 as fully
    ''' taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41C_PREMIO_ASISTENCIA_CC_
        Dim mCONCEPTOS_AUX = mCONCEPTOS
        Dim oTRAB = mTRABAJADOR
        Dim xACUMULADO_DEPTO As Double

        Try

            With mCONCEPTOS_AUX


                If .Item("41C").Capturado Then
                    ' When captured, Cap1 is a multiplier of the daily salary. Cap1 = 2 with
                    ' SueldoDiario = 400 gives a Total of 800, and 40B receives the same 800.
                    .Item("41C").Total = .Item("41C").Cap1 * oTRAB.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' Without entered values, 41C is filled only for company "002" with
                    ' CategoriaFactor "S", worker type "SNA" or "SPA", and department "304" or
                    ' "1022". Otherwise both 41C and 40B are left untouched.
                    If oTRAB.ClaveCompania.Trim() = "002" And oTRAB.CategoriaFactor = "S" _
                        And (oTRAB.TipoTrabajador.Trim() = "SNA" Or oTRAB.TipoTrabajador.Trim = "SPA") _
                        And (oTRAB.ClaveDepartamento.Trim = "304" Or oTRAB.ClaveDepartamento.Trim() = "1022") Then
                        .Item("41C").Total = oTRAB.SueldoDiario

                        ' One daily salary is granted only when DAUS equals DIASO and DIASR is
                        ' zero. DAUS 2 and DIASO 2 keep the amount, while DAUS 3 and DIASO 2 set
                        ' it to 0 before the copy into 40B.
                        xACUMULADO_DEPTO = .Item("DAUS").Total - .Item("DIASO").Total
                        If xACUMULADO_DEPTO <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If

                'gravado 
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes 41D from Cap1 when captured, otherwise keeps its incoming Total, and adds it into PGR1
    ''' as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41D_PREMIO_PRODUCTIVIDAD_
        Dim mCONCEPTOS_AUX = mCONCEPTOS


        Try

            With mCONCEPTOS_AUX


                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                'gravado 
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as 41D, applied to 41E: Cap1 when captured, incoming Total otherwise, and the
    ''' full amount added into PGR1.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_41E_PRODUCTIVIDAD_VENTAS_
        Dim mCONCEPTOS_AUX = mCONCEPTOS

        Try

            With mCONCEPTOS_AUX


                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                'gravado 
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 42 from entered values or from days, daily salary and a parameter rate. The
    ''' exempt part is capped by a per-period limit and by what remains of a yearly limit, then
    ''' mirrored into EX42. The taxable rest goes into PSGR. MOD_CALCULO "F" clears the concept
    ''' unless it is marked IsFiniquito. Nomina type SPre zeroes the concept, and company "001" can
    ''' deduct it from concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) 'Implements I_FORMULARIO.p_42_FondoAhorro
        'EXENTO "EX42" SI ESTA CAPTURADO , SE PONE EL VALOR CAPTURADO
        ' GRAVADO "42"  SI ESTA CAPTURADO , SE PONE EL VALOR CAPTURADO 

        Dim mCONCEPTOS_AUX = mCONCEPTOS
        Dim mANUALES_AUX = mANUALES
        Dim oTRAB = mTRABAJADOR
        Dim oPER = mPERIODO
        Dim xSALARIO_DIARIO As Double
        Dim xEXENTO_SIN_TOPE_MES As Double
        Dim xEXENTO_SIN_TOPE_ANO As Double
        Dim xPAGADO_FA As Double
        Dim xDIAS_PROCESAR As Integer

        Dim xPAGADO_CP As Double
        Dim xACUMULADO_DEPTO As Double = 0
        Dim xACUMULADO_DIAS_DAUS As Double = 0
        Dim xDIAS_PAGO_FA As Double


        Dim xDIAS_SUELDO_NOM As Double
        Dim xCOMP_EJECUTIVA As Boolean
        Dim xRowsDatoExtra As Data.DataRow()

        Try

            ' AplicaUma "SI" selects UMA_Diario as the base for the per-period limit, and any
            ' other value selects SalarioMinimoDf. The yearly limit picks its base separately
            ' through Exento_UMA.
            xSALARIO_DIARIO = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim xFA_Exento_Tomado_En_Cuenta As Double = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'TOPE PARA OBTENER EL EXENTO

            xDIAS_SUELDO_NOM = mCONCEPTOS("DVAC").Total


            ' In mode "F", the DVAC days are left out of both the per-period limit and the payable
            ' days.
            If MOD_CALCULO = "F" Then
                xDIAS_SUELDO_NOM = 0
            End If

            ' The limit is base × 30 × 10 × 0.13, scaled per day by the days worked. A base of 100
            ' gives 3900, which is 130 per day, so 15 days in total yields 1950.
            xEXENTO_SIN_TOPE_MES = xSALARIO_DIARIO * 30 * 10 * 0.13

            xEXENTO_SIN_TOPE_MES = (xEXENTO_SIN_TOPE_MES / 30) * (mCONCEPTOS("DNOM").Total + xDIAS_SUELDO_NOM + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)

            ' The yearly room is the same formula on its own base, minus the EX42 already
            ' accumulated. With base 100 and 1000 already exempted, this gives 3900 − 1000 = 2900.
            xEXENTO_SIN_TOPE_ANO = xFA_Exento_Tomado_En_Cuenta * 30 * 10 * 0.13

            xEXENTO_SIN_TOPE_ANO -= mANUALES_AUX("EX42").AcumuladoMensual


            ' Room is floored at zero, so an accumulation above the limit never yields a negative
            ' exemption.
            xEXENTO_SIN_TOPE_ANO = IIf(xEXENTO_SIN_TOPE_ANO <= 0, 0, xEXENTO_SIN_TOPE_ANO)


            xDIAS_PROCESAR = oPER.Dias

            ' VALIDACIONES
            With mCONCEPTOS_AUX

                'SI EL CONCEPTO DE FONDO DE AHORRO ESTA CAPTURADO
                'SE PONE EL VALOR CAPTURADO 
                ' SI NO ESTA CAPTURADO  SE CALCULA ABAJO 
                If mCONCEPTOS("42").Capturado Then

                    ' An entered Cap1 becomes the amount paid. A zero Cap1 pays nothing, and Cap2
                    ' and Cap3 are ignored here.
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        xPAGADO_FA = mCONCEPTOS("42").Total
                    Else
                        xPAGADO_FA = 0
                        mCONCEPTOS("42").Total = xPAGADO_FA
                    End If

                    ' In mode "F", a concept not marked IsFiniquito is fully cleared and
                    ' uncaptured. Because this runs before Exento is set, the exempt part is 0 as
                    ' well.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        xPAGADO_FA = 0
                        mCONCEPTOS("42").Cap1 = xPAGADO_FA
                        mCONCEPTOS("42").Cap2 = xPAGADO_FA
                        mCONCEPTOS("42").Cap3 = xPAGADO_FA
                        mCONCEPTOS("42").Total = xPAGADO_FA
                        mCONCEPTOS("42").Capturado = False
                    End If

                    ' In the captured path the whole paid amount is exempt, without the per-period
                    ' or yearly limits.
                    .Item("42").Exento = xPAGADO_FA


                Else

                    ' The worker is skipped only when its key appears between commas. The
                    ' parameter must therefore be written like ",A1,B2," for the first and last
                    ' entries to match. Leaving here also skips EX42, PSGR and the later steps.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & oTRAB.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & oTRAB.ClavePuesto.Trim & ",") <> 0 Then Exit Function


                    xDIAS_PAGO_FA = .Item("DVIG").Total + xDIAS_SUELDO_NOM + .Item("SEPD").Total + .Item("DPEND").Total
                    ' CALCULO DE DIAS APLICACION 251118

                    xACUMULADO_DIAS_DAUS = xDIAS_SUELDO_NOM + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                    xACUMULADO_DEPTO = .Item("DAUS").Total - .Item("DIASO").Total

                    ' Payable days are DVIG plus DVAC, DIASC, DPEND and SEPD, minus the difference
                    ' DAUS − DIASO. DVIG 15 with DAUS 2 and DIASO 0 gives 13 days, and a negative
                    ' result is raised to 0.
                    xDIAS_PAGO_FA = .Item("DVIG").Total + xACUMULADO_DIAS_DAUS - xACUMULADO_DEPTO

                    If xDIAS_PAGO_FA <= 0 Then
                        xDIAS_PAGO_FA = 0
                    End If

                    ' A worker type whose first letter is "S" uses the FondoAhorroSp rate, and
                    ' every other type uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        xPAGADO_CP = gPARAMS02.FondoAhorroSp
                    Else
                        xPAGADO_CP = gPARAMS02.FondoAhorroCp
                    End If

                    ' Amount = daily salary × days × rate: 500 × 13 × 0.1 = 650.
                    xPAGADO_FA = (oTRAB.SueldoDiario * xDIAS_PAGO_FA) * xPAGADO_CP

                    ' Cap1 is overwritten with the computed days, not an entered value.
                    .Item("42").Cap1 = xDIAS_PAGO_FA
                    .Item("42").Total = xPAGADO_FA

                    ' This is the same mode "F" clearing as in the captured path, done before the
                    ' exemption cap so Exento becomes 0.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        xPAGADO_FA = 0
                        mCONCEPTOS("42").Cap1 = xPAGADO_FA
                        mCONCEPTOS("42").Cap2 = xPAGADO_FA
                        mCONCEPTOS("42").Cap3 = xPAGADO_FA
                        mCONCEPTOS("42").Total = xPAGADO_FA
                        mCONCEPTOS("42").Capturado = False
                    End If

                    'TOPE DE EXENTO

                    If xEXENTO_SIN_TOPE_ANO > xEXENTO_SIN_TOPE_MES Then
                        xEXENTO_SIN_TOPE_ANO = xEXENTO_SIN_TOPE_MES
                    End If

                    ' The effective cap is the smaller of the per-period limit and the yearly
                    ' room. With 1950 and 2900 the cap is 1950, so a payment of 650 is fully
                    ' exempt and a payment of 2500 is exempt up to 1950.
                    If xPAGADO_FA > xEXENTO_SIN_TOPE_ANO Then
                        .Item("42").Exento = xEXENTO_SIN_TOPE_ANO
                    Else
                        .Item("42").Exento = xPAGADO_FA
                    End If

                End If
                ' Both branches reach this point unless the code left earlier. EX42 always mirrors
                ' the exempt amount just set.
                .Item("EX42").Total = .Item("42").Exento

                'gravado 

                .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                ' This zeroing runs after PSGR has been updated. Moving it above the PSGR line
                ' would change what PSGR receives.
                If oPER.TipoNomina = gTipoNomina.SPre Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If


                If oTRAB.ClaveCompania.Trim = "001" Then
                    ' Single quotes are doubled so that a worker key containing an apostrophe
                    ' still forms a valid DataTable.Select filter.
                    xRowsDatoExtra = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & oTRAB.Clave.Trim.Replace("'", "''") & "'")

                    xCOMP_EJECUTIVA = False

                    If xRowsDatoExtra.Length > 0 Then
                        ' A missing row or a DBNull value counts as False. Only the first matching
                        ' row is read.
                        xCOMP_EJECUTIVA = IIf(Not IsDBNull(xRowsDatoExtra(0)("COMP_EJECUTIVA")), xRowsDatoExtra(0)("COMP_EJECUTIVA"), False)
                    End If

                    If xCOMP_EJECUTIVA = True Then
                        ' When the flag is set and 13 is positive, 42 is subtracted from it: 5000
                        ' − 650 leaves 4350, all taxable.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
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
    ''' <summary>
    ''' When 42A is captured, the first nonzero of Cap1, Cap2 and Cap3 becomes its Total, and all
    ''' zero gives 0. When it is not captured, the Total is left as it came in.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
       , ByVal mPERIODO As CLS_PERIODO _
       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_42A_InteresesFondoAhorro


        Try

            Dim oCON As CLS_CONCEPTO


            oCON = mCONCEPTOS.Item("42A")
            If oCON.Capturado Then
                If oCON.Cap1 <> 0 Then
                    oCON.Total = oCON.Cap1
                ElseIf oCON.Cap2 <> 0 Then
                    oCON.Total = oCON.Cap2
                ElseIf oCON.Cap3 <> 0 Then
                    oCON.Total = oCON.Cap3
                Else
                    oCON.Total = 0
                End If
            End If
            ' 42A is neither exempt nor taxable and is not added to PGR1 or PSGR.
            oCON.Exento = 0
            oCON.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 43 from Cap1 when captured and adds it into PGR1 as fully taxable. The liquidation
    ''' routine below also writes 43.Total, so whichever runs later decides the value.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.p_43_ValesGasolina_

        Dim mCONCEPTOS_AUX = mCONCEPTOS


        Try

            With mCONCEPTOS_AUX


                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If


                'gravado 
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 44 from the first nonzero entered value. Otherwise it takes the balance of saldo "54"
    ''' when that balance exists. The whole amount is exempt and is mirrored into EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_44_DevolucionFondoAhorroTrabajador


        Try

            Dim mANUALES_AUX = mANUALES

            Dim oCON As CLS_CONCEPTO

            oCON = mCONCEPTOS.Item("44")

            If oCON.Capturado Then
                If oCON.Cap1 <> 0 Then
                    oCON.Total = oCON.Cap1
                ElseIf oCON.Cap2 <> 0 Then
                    oCON.Total = oCON.Cap2
                ElseIf oCON.Cap3 <> 0 Then
                    oCON.Total = oCON.Cap3
                Else
                    oCON.Total = 0
                End If
            Else
                ' If the balance is absent, 44 keeps its incoming Total, and that value still
                ' flows into EX44.
                If mSALDOS.Item("54") IsNot Nothing Then oCON.Total = mSALDOS.Item("54").Saldo
            End If

            mCONCEPTOS.Item("EX44").Total = oCON.Total
            oCON.Exento = oCON.Total
            oCON.Gravado = 0


        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same rules as concept 44, applied to 44A with saldo "54A", and the amount is mirrored into
    ''' EX44A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_44A_DevolucionFondoAhorroEmpresa

        Try

            Dim mANUALES_AUX = mANUALES

            Dim oCON As CLS_CONCEPTO

            oCON = mCONCEPTOS.Item("44A")

            If oCON.Capturado Then
                If oCON.Cap1 <> 0 Then
                    oCON.Total = oCON.Cap1
                ElseIf oCON.Cap2 <> 0 Then
                    oCON.Total = oCON.Cap2
                ElseIf oCON.Cap3 <> 0 Then
                    oCON.Total = oCON.Cap3
                Else
                    oCON.Total = 0
                End If
            Else
                If mSALDOS.Item("54A") IsNot Nothing Then oCON.Total = mSALDOS.Item("54A").Saldo
            End If

            mCONCEPTOS.Item("EX44A").Total = oCON.Total
            oCON.Exento = oCON.Total
            oCON.Gravado = 0


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 43 from the first nonzero entered value, or derives it from the annual accumulation of
    ''' 54 and the total of 71. Exento and Gravado are not touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_43_LiquidacionFondoAhorroTrabajador


        Try

            Dim oCON As CLS_CONCEPTO
            oCON = mCONCEPTOS.Item("43")

            If oCON.Capturado Then
                If oCON.Cap1 <> 0 Then
                    oCON.Total = oCON.Cap1
                ElseIf oCON.Cap2 <> 0 Then
                    oCON.Total = oCON.Cap2
                ElseIf oCON.Cap3 <> 0 Then
                    oCON.Total = oCON.Cap3
                Else
                    oCON.Total = 0
                End If
            Else
                ' An annual 54 of 10000 with a 71 total of 3000 gives 10000 − 1500 = 8500.
                oCON.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)  ' 28 DE DICIEMBRE

            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same formula on the same concepts 54 and 71 as the routine above, but stores the
    ''' result in 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_43A_LiquidacionFondoAhorroEmpresa


        Try

            Dim oCON As CLS_CONCEPTO
            oCON = mCONCEPTOS.Item("43A")

            If oCON.Capturado Then
                If oCON.Cap1 <> 0 Then
                    oCON.Total = oCON.Cap1
                ElseIf oCON.Cap2 <> 0 Then
                    oCON.Total = oCON.Cap2
                ElseIf oCON.Cap3 <> 0 Then
                    oCON.Total = oCON.Cap3
                Else
                    oCON.Total = 0
                End If
            Else
                oCON.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)  ' 28 DE DICIEMBRE

            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Gathers 44, 44A and 28 into 44Z and then clears those three totals. It must run after they
    ''' are computed and after anything that reads them.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   ) 'Implements I_FORMULARIO.p_44Z_LIQFAEMPTRAB_


        Dim mCONCEPTOS_AUX = mCONCEPTOS


        Try


            With mCONCEPTOS_AUX


                ' When captured but all three entered values are zero, 44Z keeps its incoming
                ' Total.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Totals of 1000, 800 and 200 give 44Z = 2000.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' These are cleared in both branches, so an entered 44Z also discards the computed
                ' 44, 44A and 28. EX44 and EX44A are not cleared here.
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





End Class
