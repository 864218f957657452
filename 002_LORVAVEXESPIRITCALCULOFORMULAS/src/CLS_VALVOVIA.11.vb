' Computes payroll deduction concepts for one worker and one period. Each function looks up
' concepts by code in the shared CLS_COLLECTION_CONCEPTOS and writes the result into that
' concept's Total, usually taken from the captured fields Capturado and Cap1 to Cap3. Codes ending
' in R are parallel concepts with their own keys and follow the same rules as their plain
' counterparts. Several functions read totals of other concepts (PERC, DEDU, DVIG, DAUS, PERCR,
' 56, 56R), so those must be filled before they run. Global parameters in gPARAMS02 supply amounts
' such as Alimentos and PolizaSeguroInfonavit, and each function reports its own exceptions in a
' message box.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.CALCULO.OBJETOS

Partial Public Class CLS_VALVOVIA
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Fills 59R. A captured concept takes its amount from Cap1 or Cap2 and returns at once.
    ''' Otherwise the automatic charge applies only when the global DescuentoComedor switch is on,
    ''' PERCR is positive, and the worker's extra-data flag does not start with N.
    ''' </summary>
    Public Function d_59_R_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim n_faltas As Double
        Dim usocomedor As String
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Dim drc() As System.Data.DataRow
        Dim scomedor As Double
        Dim tr As CLS_TRABAJADORc
        Dim p As CLS_PERIODO
        Dim sm As Double

        Try


            mc = mCONCEPTOS
            tr = mTRABAJADOR
            p = mPERIODO


            sm = gPARAMS02.SalarioMinimoDf
            scomedor = sm * 2.0 * 1.2


            ' Resetting first means a path that assigns nothing leaves 0 and not an earlier value.
            ' For example, a captured Cap2 while DescuentoComedor is on skips the multiplication
            ' and leaves 0.
            mc("59R").Total = 0.0

            If mc("59R").Capturado = True Then
                ' Cap1 is a direct amount and wins over Cap2. Cap2 is multiplied by
                ' gPARAMS02.Alimentos, so Cap2 = 3 with Alimentos = 25 gives 75.
                If mc("59R").Cap1 <> 0.0 Then
                    mc("59R").Total = mc("59R").Cap1
                ElseIf mc("59R").Cap2 <> 0.0 Then
                    'OBTENER EL DESCUENTO 1 VEZ POR SEMANA
                    If Not gPARAMS02.DescuentoComedor Then
                        mc("59R").Total = mc("59R").Cap2 * gPARAMS02.Alimentos
                    End If
                Else
                    mc("59R").Total = 0.0
                End If
                ' A captured concept never reaches the automatic day-based charge below.
                Exit Function
            End If

            usocomedor = ""
            ' Single quotes in the trimmed worker key are doubled so the DataTable filter
            ' expression stays valid. Only the first matching row is used later.
            drc = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & tr.Clave.Trim.Replace("'", "''") & "'")
            If drc.Length > 0 Then
                ' A missing row or a DBNull value leaves usocomedor empty. Only values starting
                ' with N opt out, so an empty flag counts as using the dining room.
                usocomedor = IIf(Not IsDBNull(drc(0).Item("uso_comedor")), drc(0).Item("uso_comedor"), "")
            End If

            ' And is not short-circuiting, so the PERCR lookup runs even when DescuentoComedor is
            ' off. Mid on an empty string yields an empty string, which passes the <> "N" test.
            If gPARAMS02.DescuentoComedor And mc("PERCR").Total > 0.0 And Mid(usocomedor.Trim.ToUpper, 1, 1) <> "N" Then

                ' Chargeable days are DVIGR + DPENDR + SEPDR minus DAUSR, floored at zero.
                n_faltas = mc("DVIGR").Total + mc("DPENDR").Total + mc("SEPDR").Total
                n_faltas = n_faltas - mc("DAUSR").Total
                n_faltas = IIf(n_faltas < 0.0, 0, n_faltas)

                ' Payroll type 1 drops one day and type 2 drops two; other types drop none.
                ' Example: DVIGR 7, DAUSR 1 gives 6, type 1 gives 5, and with Alimentos 25 the
                ' total is 125.
                If p.TipoNomina = 1 Then n_faltas -= 1
                If p.TipoNomina = 2 Then n_faltas -= 2

                ' If the type deduction leaves zero or fewer days, the total is 0 and never
                ' negative.
                mc("59R").Total = IIf(n_faltas > 0.0, gPARAMS02.Alimentos * n_faltas, 0)

            End If

        Catch ex As Exception
            ' The exception is only displayed; Total keeps whatever was assigned before the
            ' failure and the caller continues.
            MessageBox.Show("d_59_R_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' 60A is reset to 0 and then takes Cap1 only when captured, so an uncaptured concept always
    ''' ends at 0.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS

            mc("60A").Total = 0.0

            If mc("60A").Capturado Then
                If mc("60A").Cap1 <> 0.0 Then
                    mc("60A").Total = mc("60A").Cap1
                Else
                    mc("60A").Total = 0.0
                End If
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 60A for key 60AR: reset to 0, then Cap1 only when captured.
    ''' </summary>
    Public Function d_60A_R_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS

            mc("60AR").Total = 0.0

            If mc("60AR").Capturado Then
                If mc("60AR").Cap1 <> 0.0 Then
                    mc("60AR").Total = mc("60AR").Cap1
                Else
                    mc("60AR").Total = 0.0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_R_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is the daily wage times Cap1 plus the fixed amount Cap2, whether or not the concept is
    ''' captured. Example: SueldoDiario 200, Cap1 2, Cap2 50 gives 450.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try


            Dim tr As CLS_TRABAJADORc
            tr = mTRABAJADOR

            mc = mCONCEPTOS
            mc("61").Total = (tr.SueldoDiario * mc("61").Cap1) + mc("61").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same formula as concept 61, applied to 61R.
    ''' </summary>
    Public Function d_61_R_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try


            Dim tr As CLS_TRABAJADORc
            tr = mTRABAJADOR

            mc = mCONCEPTOS
            mc("61R").Total = (tr.SueldoDiario * mc("61R").Cap1) + mc("61R").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_R_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured Cap1 is copied and capped at 300, so 450 becomes 300 and 120 stays 120. When
    ''' not captured, Total is not touched, not even reset.
    ''' </summary>
    Public Function d_64_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            Dim tr As CLS_TRABAJADORc
            tr = mTRABAJADOR

            mc = mCONCEPTOS

            If mc("64").Capturado Then
                mc("64").Total = mc("64").Cap1
                If mc("64").Total > 300.0 Then mc("64").Total = 300.0
            End If

        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 65 takes Cap1 directly. Otherwise 65 is derived from PERC, DEDU and the REMA
    ''' concept, which is first filled from its own capture or from the remanente lookup.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS

            If mc("65").Capturado Then
                mc("65").Total = mc("65").Cap1
            Else

                If mc("REMA").Capturado Then
                    mc("REMA").Total = mc("REMA").Cap1
                Else
                    Dim dtAforo As DataTable
                    ' Asks CLS_CALCULO.AfectaRemanenteExtras for the worker's remanente using the
                    ' trimmed company and worker keys, an amount of 0.0 and mode "T". Only the
                    ' REMANENTE column of the first row is read.
                    dtAforo = CLS_CALCULO.AfectaRemanenteExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, 0.0, "T")
                    Dim MontoRemanenteAplicado As Double
                    If Not dtAforo Is Nothing AndAlso dtAforo.Rows.Count > 0 Then
                        ' With no table or no rows, MontoRemanenteAplicado keeps its default of 0.
                        MontoRemanenteAplicado = dtAforo.Rows(0)("REMANENTE")
                    End If
                    ' The fetched amount is stored in both Cap1 and Total, so later code reading
                    ' either field sees the same value.
                    mc("REMA").Cap1 = MontoRemanenteAplicado
                    mc("REMA").Total = mc("REMA").Cap1
                End If


                Dim s1 As Double

                ' When perceptions exceed REMA, 65 is PERC minus DEDU minus REMA. Example: PERC
                ' 5000, DEDU 1200, REMA 300 gives 3500. This uses DEDU as it stands when this
                ' function runs.
                If mc("PERC").Total > mc("REMA").Total Then

                    s1 = mc("PERC").Total - mc("DEDU").Total
                    mc("65").Total = s1 - mc("REMA").Total
                Else
                    mc("65").Total = 0
                End If

                ' A worker whose DVIG minus DAUS is zero or less gets 0 whatever the earlier
                ' result was. Example: DVIG 7, DAUS 7.
                If mc("DVIG").Total - mc("DAUS").Total <= 0 Then
                    mc("65").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 65R from the first nonzero of Cap1, Cap2 or Cap3, without checking Capturado. When all
    ''' three are zero, Total is left unchanged.
    ''' </summary>
    Public Function d_65_R_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try


            mc = mCONCEPTOS

            If mc("65R").Cap1 <> 0.0 Then
                mc("65R").Total = mc("65R").Cap1
            ElseIf mc("65R").Cap2 <> 0.0 Then
                mc("65R").Total = mc("65R").Cap2
            ElseIf mc("65R").Cap3 <> 0.0 Then
                mc("65R").Total = mc("65R").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65_R_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 65A takes Cap1, or 0 when Cap1 is 0. An uncaptured 65A keeps its existing Total.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS
            If mc("65A").Capturado Then
                If mc("65A").Cap1 <> 0 Then
                    mc("65A").Total = mc("65A").Cap1
                Else
                    mc("65A").Total = 0
                End If
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 65A for key 65AR.
    ''' </summary>
    Public Function d_65A_R_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS
            If mc("65AR").Capturado Then
                If mc("65AR").Cap1 <> 0 Then
                    mc("65AR").Total = mc("65AR").Cap1
                Else
                    mc("65AR").Total = 0
                End If
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_R_Descuento_Tintoreria_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 multiplies the worker's daily wage and Cap2 adds a fixed amount. Example: Cap1 3,
    ''' SueldoDiario 150, Cap2 20 gives 470. Capturado is not checked.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS
            mc("65B").Total = (mc("65B").Cap1 * mTRABAJADOR.SueldoDiario) + mc("65B").Cap2

        Catch ex As Exception
            MessageBox.Show("d_65B_Retroactivo_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same daily-wage formula as 65B, applied to 65BR.
    ''' </summary>
    Public Function d_65B_R_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS
            mc("65BR").Total = (mc("65BR").Cap1 * mTRABAJADOR.SueldoDiario) + mc("65BR").Cap2

        Catch ex As Exception
            MessageBox.Show("d_65B_R_Retroactivo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is copied into 65C without checking Capturado, so any earlier Total is always replaced.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS

            mc("65C").Total = mc("65C").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same unconditional copy as 65C, for 65CR.
    ''' </summary>
    Public Function d_65C_R_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS

            mc("65CR").Total = mc("65CR").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65C_R_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 65FR is overwritten with Cap1; otherwise Total is kept.
    ''' </summary>
    Public Function d_65F_R_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS

            If mc("65FR").Capturado Then
                mc("65FR").Total = mc("65FR").Cap1
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_65F_R_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike 65FR, 65E copies Cap1 whether or not it is captured.
    ''' </summary>
    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS

            mc("65E").Total = mc("65E").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 66 is charged only when concept 56 has a nonzero total, so 56 must be computed
    ''' first; otherwise 66 is set to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mc, cmanuales As CLS_COLLECTION_CONCEPTOS
        Dim p As CLS_PERIODO
        Dim tr As CLS_TRABAJADORc
        Try

            tr = mTRABAJADOR
            p = mPERIODO

            mc = mCONCEPTOS
            cmanuales = mANUALES

            If mc("56").Total <> 0 Then

                ' A captured 66 takes the first nonzero of Cap1, Cap2 or Cap3.
                If mc("66").Capturado Then

                    If mc("66").Cap1 <> 0 Then
                        mc("66").Total = mc("66").Cap1
                    ElseIf mc("66").Cap2 <> 0 Then
                        mc("66").Total = mc("66").Cap2
                    ElseIf mc("66").Cap3 <> 0 Then
                        mc("66").Total = mc("66").Cap3
                    Else
                        ' Reached only when all three captures are zero, so this sets the total to
                        ' 0.
                        mc("66").Total = mc("66").Cap1
                    End If
                Else
                    ' When not captured, the global policy amount is charged only in a period
                    ' flagged as a bimester start. In other periods Total keeps its prior value.
                    If p.IsBimestreInicio Then
                        mc("66").Total = gPARAMS02.PolizaSeguroInfonavit
                    End If
                End If
            Else
                mc("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors concept 66 using 56R as the gate and 66R as the target, with the same capture
    ''' priority and the same bimester-start charge.
    ''' </summary>
    Public Function d_66_R_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mc, cmanuales As CLS_COLLECTION_CONCEPTOS
        Dim p As CLS_PERIODO
        Dim tr As CLS_TRABAJADORc
        Try

            tr = mTRABAJADOR
            p = mPERIODO

            mc = mCONCEPTOS
            cmanuales = mANUALES

            If mc("56R").Total <> 0 Then

                If mc("66R").Capturado Then
                    If mc("66R").Cap1 <> 0 Then
                        mc("66R").Total = mc("66R").Cap1
                    ElseIf mc("66R").Cap2 <> 0 Then
                        mc("66R").Total = mc("66R").Cap2
                    ElseIf mc("66R").Cap3 <> 0 Then
                        mc("66R").Total = mc("66R").Cap3
                    Else
                        ' Reached only when Cap1, Cap2 and Cap3 are all zero, so the total becomes
                        ' 0.
                        mc("66R").Total = mc("66R").Cap1
                    End If
                Else
                    If p.IsBimestreInicio Then
                        mc("66R").Total = gPARAMS02.PolizaSeguroInfonavit
                    End If
                End If
            Else
                mc("66R").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_66_R_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 68R takes Cap1; an uncaptured one is left as is.
    ''' </summary>
    Public Function d_68_R_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS

            If mc("68R").Capturado Then
                mc("68R").Total = mc("68R").Cap1
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_68_R_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 69 copies Cap1 unconditionally.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS

            mc("69").Total = mc("69").Cap1

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 69R copies Cap1 unconditionally.
    ''' </summary>
    Public Function d_69_R_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try
            mc = mCONCEPTOS

            mc("69R").Total = mc("69R").Cap1

        Catch ex As Exception
            MessageBox.Show("d_69_R_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 73 copies Cap1 unconditionally.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS

            mc("73").Total = mc("73").Cap1

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 84 takes Cap1; otherwise Total is untouched.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS
            If mc("84").Capturado Then
                mc("84").Total = mc("84").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only copy for 84R.
    ''' </summary>
    Public Function d_84_R_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS
            If mc("84R").Capturado Then
                mc("84R").Total = mc("84R").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_84_R_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 85 copies Cap1 unconditionally, replacing any earlier Total.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS
            mc("85").Total = mc("85").Cap1

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 85R copies Cap1 unconditionally.
    ''' </summary>
    Public Function d_85_R_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try


            mc = mCONCEPTOS
            mc("85R").Total = mc("85R").Cap1

        Catch ex As Exception
            MessageBox.Show("d_85_R_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 86 copies Cap1 unconditionally.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS
            mc("86").Total = mc("86").Cap1

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 86R copies Cap1 unconditionally.
    ''' </summary>
    Public Function d_86_R_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS
            mc("86R").Total = mc("86R").Cap1

        Catch ex As Exception
            MessageBox.Show("d_86_R_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 90 is overwritten with Cap1.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS
            If mc("90").Capturado Then
                mc("90").Total = mc("90").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 90R is overwritten with Cap1.
    ''' </summary>
    Public Function d_90_R_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS
            If mc("90R").Capturado Then
                mc("90R").Total = mc("90R").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_90_R_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 99 is always recalculated from CLS_CONCEPTO.GetSobreGiro, so any captured Cap1 is
    ''' replaced on every run.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mc As CLS_COLLECTION_CONCEPTOS
        Try

            mc = mCONCEPTOS

            With mTRABAJADOR
                With mPERIODO
                    ' Inside the inner With, .SecuenciaActual and .Clave resolve to mPERIODO,
                    ' which is why the worker key is written out in full as mTRABAJADOR.Clave.
                    mc("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                End With
            End With
            ' Total mirrors the fetched Cap1 so both fields hold the same value.
            mc("99").Total = mc("99").Cap1


        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
End Class
