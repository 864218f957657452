' Computes one payroll concept per method for a given worker and period by writing Total, Exento
' and Gravado on items of the shared concept collection, which are keyed by codes such as "41",
' "42" or "44Z". A captured entry (Capturado with Cap1, and in several methods Cap2 then Cap3 as
' fallbacks) takes priority. Otherwise the amount comes from other concepts' totals, parameters in
' gPARAMS02, saved balances in mSALDOS, or the worker's own data. Several methods add their result
' into the accumulator concepts PGR1, PSGR or EX44 with +=, so running a method twice for the same
' worker counts its amount twice. Inputs such as DNOM, DVIG, DAUS, 44 and 44A must already hold
' their totals, so the order of calls matters.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ENUMERACIONES

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured entry sets Total to the first non-zero of Cap1, Cap2 and Cap3, or to 0, and no
    ''' cap is applied to it. Otherwise CategoriaFactor "C" or "S" selects a pair of parameters. If
    ''' only the first of the pair is positive, it is a factor on SueldoDiario times DVIG days. If
    ''' only the second is positive, it is a fixed amount. If both or neither are positive, or the
    ''' category is neither letter, Total keeps the value it already had. Gravado is always the
    ''' whole Total.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCONCEPTO As CLS_CONCEPTO
        Dim Valor As Double
        Try

            With mTRABAJADOR
                Dim vFondoAhorro, vtotalPercepciones As Double
                Dim vSalarioMinimoDiario, vSalarioMinimoGeneral As Double

                vSalarioMinimoGeneral = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                vSalarioMinimoDiario = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                vFondoAhorro = mCONCEPTOS.Item("DNOM").Total
                vtotalPercepciones = vSalarioMinimoGeneral * vFondoAhorro

                mCONCEPTO = mCONCEPTOS.Item("41")

                With mCONCEPTO


                    If .Capturado Then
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

                        ' Example: SueldoDiario 500 with PremioAsistenciaCp 0.1 and DVIG 7 gives
                        ' 500 × 0.1 × 7 = 350. If PremioAsistenciaCc is 200 and Cp is 0, Total is
                        ' simply 200.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                                .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaCp * mCONCEPTOS.Item("DVIG").Total
                            End If
                            If gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        End If

                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                                .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * mCONCEPTOS.Item("DVIG").Total
                            End If
                            If gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc
                            End If
                        End If
                        ' The cap is reached only on the computed path; with a cap of 700, a
                        ' computed 350 stays 350, while 900 is cut to 700.
                        If .Total >= vtotalPercepciones Then
                            .Total = vtotalPercepciones
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            ' Each handler names its method in the message and then returns, leaving the concept
            ' with whatever fields were already written before the error.
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 replaces Total; Cap2 and Cap3 are ignored here. When nothing is
    ''' captured, the Total already on 41A is kept, and all of it becomes Gravado.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("41A").Capturado Then
                            .Item("41A").Total = .Item("41A").Cap1
                        End If
                        .Item("41A").Exento = 0
                        .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When nothing is captured, only workers with both ClaveCompania "005" and ClaveSucursal "005"
    ''' receive the Cap1 of concept 40B. Everyone else keeps 41B's existing Total. Whatever Total
    ''' results is added to PGR1 before the Exento and Gravado split.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("41B").Capturado Then
                        .Item("41B").Total = .Item("41B").Cap1
                    Else
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            .Item("41B").Total = .Item("40B").Cap1
                        End If
                    End If

                    .Item("PGR1").Total += .Item("41B").Total

                    .Item("41B").Exento = 0
                    .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 is a count of days multiplied by SueldoDiario; for example, 2 days at 400
    ''' gives 800. The result is copied into 40B's Total as fully Gravado, and in both branches 41C
    ''' is then added to PGR1.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim vdias As Double
                    If .Item("41C").Capturado Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    Else
                        ' Only company "002", category "S", worker type "SNA" or "SPA", and
                        ' department "304" or "1022" qualify. For anyone else, 41C and 40B keep
                        ' their previous values.
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor.Trim = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                            .Item("41C").Total = mTRABAJADOR.SueldoDiario
                            ' One day's salary is paid only when DAUS minus DIASO is zero and
                            ' DIASR is zero. For example, DAUS 1 with DIASO 1 still pays, but DAUS
                            ' 2 with DIASO 1, or any DIASR, sets it to 0.
                            vdias = .Item("DAUS").Total - .Item("DIASO").Total
                            If vdias <> 0 Or .Item("DIASR").Total <> 0 Then .Item("41C").Total = 0
                            .Item("40B").Total = .Item("41C").Total
                            .Item("40B").Exento = 0
                            .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                        End If
                    End If

                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise 41D's existing Total is used. In either case the
    ''' amount is added to PGR1 and is fully Gravado.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 41D: a captured Cap1 or the existing Total is added to PGR1 and
    ''' split as fully Gravado.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' MOD_CALCULO "F" removes vacation days from every day count. Unless concept 42 has
    ''' IsFiniquito set, it also zeroes 42's captures and Total and clears Capturado. Other values
    ''' follow the normal path.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                       , ByVal MOD_CALCULO As String)

        Dim rowSS() As DataRow
        Dim IsEjecutivo As Boolean
        Dim FondoMensual As Double
        Dim FondoAhorro As Double
        Dim ExentoMensual As Double
        Dim DiasMaximoxMes As Integer

        Try

            Dim vdiasAusentismos As Double = 0

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim vSMGdf As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim vSMGEx_Df As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim vdiasVacaciones As Double = .Item("DVAC").Total


                        If MOD_CALCULO = "F" Then
                            vdiasVacaciones = 0
                        End If


                        ' The monthly ceiling is base × 30 × 10 × 0.13, prorated per day over
                        ' DNOM, vacation, SEPD, DPEND and DIASO. For example, a base of 100 gives
                        ' 3900 per month, which is 130 per day, so 15 days gives 1950.
                        FondoMensual = vSMGdf * 30 * 10 * 0.13
                        FondoMensual = (FondoMensual / 30) * ((.Item("DNOM").Total + vdiasVacaciones + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total))

                        ' The exempt room for the month uses the same product on the Exento_UMA
                        ' base, less the EX42 already accumulated this month, and is floored at 0.
                        ' For example, 3900 minus 3000 accumulated leaves 900.
                        ExentoMensual = vSMGEx_Df * 30 * 10 * 0.13
                        ExentoMensual = ExentoMensual - mANUALES.Item("EX42").AcumuladoMensual
                        ExentoMensual = IIf(ExentoMensual <= 0, 0, ExentoMensual)

                        DiasMaximoxMes = mPERIODO.Dias
                        ' A non-zero captured Cap1 becomes Total and is treated as fully exempt; a
                        ' zero Cap1 gives 0. This path skips the computed formula and the
                        ' exclusion lists and goes straight to the shared tail at Es_Capturado.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If .Item("42").Cap1 <> 0 Then
                                .Item("42").Total = .Item("42").Cap1
                                FondoAhorro = .Item("42").Total
                            Else
                                FondoAhorro = 0
                                .Item("42").Total = FondoAhorro
                            End If


                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                FondoAhorro = 0
                                .Item("42").Cap1 = FondoAhorro
                                .Item("42").Cap2 = FondoAhorro
                                .Item("42").Cap3 = FondoAhorro
                                .Item("42").Total = FondoAhorro
                                .Item("42").Capturado = False
                            End If


                            .Item("42").Exento = FondoAhorro
                            .Item("EX42").Total = .Item("42").Exento
                            .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                            GoTo Es_Capturado

                        End If

                        ' The code is wrapped in commas before InStr searches the lists, so
                        ' department "30" does not match "304". The lists therefore need leading
                        ' and trailing commas for their first and last entries to match. A match
                        ' leaves concept 42 unchanged.
                        If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                        If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                        Dim vdiasMaximosPeriodoFactor As Double = 0
                        Dim vdiasMaximosPeriodoaPagar As Double = 0

                        vdiasMaximosPeriodoFactor = .Item("DVIG").Total + vdiasVacaciones + .Item("SEPD").Total + .Item("DPEND").Total
                        vdiasMaximosPeriodoaPagar = vdiasVacaciones + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                        vdiasAusentismos = (.Item("DAUS").Total - .Item("DIASO").Total)

                        ' Factor days are DVIG + vacation + DIASC + DPEND + SEPD − (DAUS − DIASO),
                        ' floored at 0. For example, DVIG 15 with DAUS 2 and DIASO 1, and the rest
                        ' 0, gives 14 days.
                        vdiasMaximosPeriodoFactor = (.Item("DVIG").Total + vdiasMaximosPeriodoaPagar) - vdiasAusentismos


                        If vdiasMaximosPeriodoFactor <= 0 Then
                            vdiasMaximosPeriodoFactor = 0
                        End If

                        Dim vFactor As Double

                        ' Worker types whose first letter is "S" use FondoAhorroSp; every other
                        ' type, including an empty one, uses FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            vFactor = gPARAMS02.FondoAhorroSp
                        Else
                            vFactor = gPARAMS02.FondoAhorroCp
                        End If

                        ' Example: SueldoDiario 400 × 14 days × 0.13 gives 728. Cap1 stores the 14
                        ' days so the day count used stays visible on the concept.
                        FondoAhorro = mTRABAJADOR.SueldoDiario * (vdiasMaximosPeriodoFactor) * vFactor
                        .Item("42").Cap1 = vdiasMaximosPeriodoFactor
                        .Item("42").Total = FondoAhorro

                        If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                            FondoAhorro = 0
                            .Item("42").Cap1 = FondoAhorro
                            .Item("42").Cap2 = FondoAhorro
                            .Item("42").Cap3 = FondoAhorro
                            .Item("42").Total = FondoAhorro
                            .Item("42").Capturado = False
                        End If

                        ' The amount is capped at the prorated monthly ceiling. Exento is the
                        ' smaller of that amount and the remaining exempt room; for example, 728
                        ' against 900 of room is fully exempt, while against 500 of room only 500
                        ' is.
                        If FondoAhorro > FondoMensual Then FondoAhorro = FondoMensual
                        If FondoAhorro > ExentoMensual Then
                            .Item("42").Exento = ExentoMensual
                        Else
                            .Item("42").Exento = FondoAhorro
                        End If

' Both paths meet here. Total is rewritten with the possibly capped FondoAhorro, and EX42 mirrors
' 42's Exento.
Es_Capturado:
                        .Item("42").Total = FondoAhorro
                        .Item("EX42").Total = .Item("42").Exento
                        ' An extraordinary payroll clears 42 and EX42 below, so the taxable part
                        ' is not added to PSGR.
                        If mPERIODO.TipoNomina = TIPO_NOMINA.EXTRAORDINARIA Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        Else
                            .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                        End If

                        ' For company "001", the worker's COMP_EJECUTIVA flag is read from
                        ' gdtDATOsEXTRAS by Clave, with single quotes doubled for the Select
                        ' filter. A missing row or a DBNull value counts as not executive.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            rowSS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                            IsEjecutivo = False
                            If rowSS.Length > 0 Then
                                IsEjecutivo = IIf(IsDBNull(rowSS(0)("COMP_EJECUTIVA")) = False, rowSS(0)("COMP_EJECUTIVA"), False)
                            End If

                            If IsEjecutivo Then

                                ' For executives whose concept 13 is positive, 42's Total is
                                ' subtracted from 13, and all of 13 becomes Gravado.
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


    End Function

    ''' <summary>
    ''' A captured entry sets Total to the first non-zero of Cap1, Cap2 and Cap3, or to 0; without a
    ''' capture the existing Total is kept. Exento and Gravado are both set to 0 in every case.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("42A")
                If .Capturado Then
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
    ''' A captured Cap1 or the existing Total on concept 43 is added to PGR1 and is fully Gravado.
    ''' Concept 43 is the same item that p_43_LiquidacionFondoAhorroTrabajador writes.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured values follow the Cap1, Cap2, Cap3 order and leave Exento, Gravado and EX44
    ''' untouched. Without a capture, a saved balance "54" becomes the whole Total, fully exempt,
    ''' and is added to EX44, which p_44A also feeds.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim vTrabajador As CLS_TRABAJADORc
        Dim mcanuales As CLS_COLLECTION_CONCEPTOS
        Dim Valor As Double
        Try

            mcanuales = mANUALES
            vTrabajador = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS.Item("44")
            With mCONCEPTO
                If .Capturado Then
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
                    ' When there is no saved balance "54", the uncaptured concept keeps all its
                    ' previous fields.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44 but reads the saved balance "54A" and writes concept 44A, adding to the same
    ''' EX44 accumulator; for example, balances of 5000 and 4000 leave EX44 at 9000 above its prior
    ''' value.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim vTrabajador As CLS_TRABAJADORc
        Dim mcanuales As CLS_COLLECTION_CONCEPTOS
        Dim Valor As Double

        Try
            mcanuales = mANUALES
            vTrabajador = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS.Item("44A")
            With mCONCEPTO
                If .Capturado Then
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
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Without a capture, Total is the annual accumulation of concept 54 minus half of concept 71's
    ''' Total. For example, 10000 accumulated with 71 at 600 gives 9700. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43")
                If .Capturado Then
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured values use the same Cap1, Cap2, Cap3 fallback as the other methods. Exento and
    ''' Gravado of 43A keep whatever values they held before.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS.Item("43A")
                If .Capturado Then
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
                    ' The same formula as the worker's payout, based on concept 54A.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums 44, 44A and 28 into 44Z, then zeroes the three source Totals in both branches, so the
    ''' combined amount appears only on 44Z. This method must run after p_44 and p_44A, or it sums
    ''' their earlier Totals.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' If the entry is captured but all three Cap values are zero, 44Z keeps its
                ' previous Total instead of being set to 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 at 5000, 44A at 5000 and 28 at 300 give 44Z = 10300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' Exento and Gravado of 44Z are both set to 0, whichever branch produced the
                ' Total.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

End Class
