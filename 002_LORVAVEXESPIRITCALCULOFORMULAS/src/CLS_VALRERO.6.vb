' Computes payroll concept amounts for one worker in one period by writing into the shared concept
' collection, where each entry is looked up by a code string. Most methods follow one pattern: a
' captured value (Capturado with Cap1, or the first nonzero of Cap1 to Cap3) overrides the
' computed Total, then the Total is split into Exento and Gravado and added to an aggregate entry
' such as EX46 or PGR1. The 46A method fills the 46B to 46D totals, which their own methods then
' classify, and the two ISPT methods read PGR1, so they depend on the methods that add to PGR1
' running first. No method assigns a return value, and errors are shown in a MessageBox and
' swallowed, leaving any entries not yet written unchanged.
Imports Evrera.CalculoNomina
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

#Region " NUMERALES "

#Region " Formulas de INCAPACIDADES "

    ''' <summary>
    ''' Splits an incapacity amount across 46A to 46D from the worker's row in gdtINCAPACIDADESANTI,
    ''' unless 46A is captured. Either way, 46A ends fully exempt and its Total is added to EX46.
    ''' The 46B to 46D methods only classify whatever Total they already hold, so this method needs
    ''' to run before them for computed amounts to reach EX46.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' On a captured 46A, only 46A's Total is set from Cap1, and the 46B, 46C and 46D
            ' totals are left exactly as they were.
            If oCONCEPTOS.Item("46A").Capturado = True Then

                oCONCEPTOS.Item("46A").Total = oCONCEPTOS.Item("46A").Cap1

            Else
                ' Single quotes in the trimmed worker key are doubled, so the value stays a valid
                ' quoted literal inside the DataTable.Select filter expression.
                Dim filtro As String = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                ' Only the first matching row is read, at the next test; any further rows for the
                ' same worker do not affect the result.
                Dim rowINCAPACIDAD As DataRow() = gdtINCAPACIDADESANTI.[Select](filtro)
                Dim dias As Integer
                Dim tipo, clasificacion As String
                Dim AlEmpleado, AlIMSS, INFONAVIT, INFONACOSTAR As Double

                If rowINCAPACIDAD.Length > 0 Then
                    Dim Enf As DataRow = rowINCAPACIDAD(0)
                    ' CInt and CStr throw on a DBNull field, which jumps to the Catch before any
                    ' of the four totals are written.
                    dias = CInt(Enf("duracion"))
                    tipo = CStr(Enf("tipo"))
                    clasificacion = CStr(Enf("clasificacion"))

                    AlEmpleado = 0
                    AlIMSS = 0
                    INFONAVIT = 0
                    INFONACOSTAR = 0

                    ' For type EG with a classification starting with "2", the first three days
                    ' are dropped only when the duration exceeds 3, so 7 days become 4 while 3
                    ' days stay 3. Mid returns an empty string on an empty classification, so that
                    ' case keeps all days.
                    If tipo.Trim = "EG" Then
                        If Mid(clasificacion, 1, 1) = "2" Then
                            If dias > 3 Then
                                dias = dias - 3
                            End If
                        End If
                    End If

                    ' Only a TipoFactor equal to one of the listed codes takes the unionized
                    ' branch.
                    If Array.IndexOf(New String() {"CB", "CC", "CD", "CE", "SA"}, oTRABAJADOR.TipoFactor.Trim) >= 0 Then 'SINDICALIZADOS 

                        ' Unionized EG splits the daily salary, not the integrated one, 40/60
                        ' between 46A and 46B: SueldoDiario 500 over 4 days gives 46A = 800 and
                        ' 46B = 1200.
                        If tipo.Trim = "EG" Then
                            AlEmpleado = oTRABAJADOR.SueldoDiario * dias * 0.4
                            AlIMSS = oTRABAJADOR.SueldoDiario * dias * 0.6
                            INFONAVIT = 0
                            INFONACOSTAR = 0
                        End If
                        ' AT and RT put the full integrated salary times days into 46C. A tipo
                        ' matching none of the three lists leaves all four amounts at zero.
                        If tipo.Trim = "AT" Or tipo.Trim = "RT" Then
                            AlEmpleado = 0
                            AlIMSS = 0
                            INFONAVIT = oTRABAJADOR.SueldoIntegrado * dias
                            INFONACOSTAR = 0
                        End If
                        If tipo.Trim = "POS" Or tipo.Trim = "ENL" Or tipo.Trim = "PRE" Or tipo.Trim = "MAT" Then
                            AlEmpleado = 0
                            AlIMSS = 0
                            INFONAVIT = 0
                            INFONACOSTAR = oTRABAJADOR.SueldoIntegrado * dias
                        End If

                    Else 'CONFIANZA   

                        ' In this branch, EG pays nothing to 46A and 60% of the integrated salary
                        ' into 46B: SueldoIntegrado 600 over 4 days gives 1440. The AT/RT and
                        ' POS/ENL/PRE/MAT cases repeat the unionized rules.
                        If tipo.Trim = "EG" Then
                            AlEmpleado = 0
                            AlIMSS = oTRABAJADOR.SueldoIntegrado * dias * 0.6
                            INFONAVIT = 0
                            INFONACOSTAR = 0
                        End If
                        If tipo.Trim = "AT" Or tipo.Trim = "RT" Then
                            AlEmpleado = 0
                            AlIMSS = 0
                            INFONAVIT = oTRABAJADOR.SueldoIntegrado * dias
                            INFONACOSTAR = 0
                        End If
                        If tipo.Trim = "POS" Or tipo.Trim = "ENL" Or tipo.Trim = "PRE" Or tipo.Trim = "MAT" Then
                            AlEmpleado = 0
                            AlIMSS = 0
                            INFONAVIT = 0
                            INFONACOSTAR = oTRABAJADOR.SueldoIntegrado * dias
                        End If
                    End If

                End If

                ' All four totals are assigned, not added, so on this path any earlier values in
                ' 46B, 46C and 46D are overwritten, zeros included.
                oCONCEPTOS.Item("46A").Total = AlEmpleado
                oCONCEPTOS.Item("46B").Total = AlIMSS
                oCONCEPTOS.Item("46C").Total = INFONAVIT
                oCONCEPTOS.Item("46D").Total = INFONACOSTAR
            End If

            ' Runs on both the captured and computed paths. EX46 is added to, never reset, here,
            ' so calling this method twice in one run counts 46A twice.
            oCONCEPTOS.Item("46A").Exento = oCONCEPTOS.Item("46A").Total
            oCONCEPTOS.Item("46A").Gravado = 0

            oCONCEPTOS.Item("EX46").Total = oCONCEPTOS.Item("EX46").Total + oCONCEPTOS.Item("46A").Exento

        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Keeps the Total that the 46A method computed unless 46B is captured, then marks it wholly
    ''' exempt and adds it to EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("46B").Capturado = True Then

                oCONCEPTOS.Item("46B").Total = oCONCEPTOS.Item("46B").Cap1

            End If

            oCONCEPTOS.Item("46B").Exento = oCONCEPTOS.Item("46B").Total
            oCONCEPTOS.Item("46B").Gravado = 0

            oCONCEPTOS.Item("EX46").Total = oCONCEPTOS.Item("EX46").Total + oCONCEPTOS.Item("46B").Exento

        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same rule as 46B for 46C: a captured Cap1 replaces the Total left by the 46A method, and the
    ''' result is fully exempt and added to EX46.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("46C").Capturado = True Then

                oCONCEPTOS.Item("46C").Total = oCONCEPTOS.Item("46C").Cap1

            End If

            oCONCEPTOS.Item("46C").Exento = oCONCEPTOS.Item("46C").Total
            oCONCEPTOS.Item("46C").Gravado = 0

            oCONCEPTOS.Item("EX46").Total = oCONCEPTOS.Item("EX46").Total + oCONCEPTOS.Item("46C").Exento

        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same rule for 46D, the concept that the 46A method fills for the POS, ENL, PRE and MAT
    ''' types.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("46D").Capturado = True Then

                oCONCEPTOS.Item("46D").Total = oCONCEPTOS.Item("46D").Cap1

            End If

            oCONCEPTOS.Item("46D").Exento = oCONCEPTOS.Item("46D").Total
            oCONCEPTOS.Item("46D").Gravado = 0

            oCONCEPTOS.Item("EX46").Total = oCONCEPTOS.Item("EX46").Total + oCONCEPTOS.Item("46D").Exento

        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 46E is never written by the 46A method, so without a capture it classifies whatever Total
    ''' the entry already holds, all of it exempt and added to EX46.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("46E").Capturado = True Then

                oCONCEPTOS.Item("46E").Total = oCONCEPTOS.Item("46E").Cap1

            End If

            oCONCEPTOS.Item("46E").Exento = oCONCEPTOS.Item("46E").Total
            oCONCEPTOS.Item("46E").Gravado = 0

            oCONCEPTOS.Item("EX46").Total = oCONCEPTOS.Item("EX46").Total + oCONCEPTOS.Item("46E").Exento

        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function
    ''numeral 106
    ''Rembolso de Gastos Medicos PGR.
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Adds the whole 47 Total to PGR1, the base the ISPT methods tax. Exento is forced to 0,
        ' so Gravado equals the Total.
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("47").Capturado = True Then

                oCONCEPTOS.Item("47").Total = oCONCEPTOS.Item("47").Cap1

            End If

            oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Total + oCONCEPTOS.Item("47").Total

            oCONCEPTOS.Item("47").Exento = 0
            oCONCEPTOS.Item("47").Gravado = oCONCEPTOS.Item("47").Total - oCONCEPTOS.Item("47").Exento

        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function

    ''numeral 107
    ''INDEMNIZACIONES POR RIESGO ENFERMEDAD O MATERNIDAD
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same fully taxable pattern as 47: the captured or existing Total is added to PGR1, and
        ' Gravado = Total because Exento is 0.
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("48").Capturado = True Then

                oCONCEPTOS.Item("48").Total = oCONCEPTOS.Item("48").Cap1

            End If

            oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Total + oCONCEPTOS.Item("48").Total

            oCONCEPTOS.Item("48").Exento = 0
            oCONCEPTOS.Item("48").Gravado = oCONCEPTOS.Item("48").Total - oCONCEPTOS.Item("48").Exento

        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully taxable: the 49Y Total goes into PGR1 and becomes all Gravado.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("49Y").Capturado = True Then

                oCONCEPTOS.Item("49Y").Total = oCONCEPTOS.Item("49Y").Cap1

            End If

            oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Total + oCONCEPTOS.Item("49Y").Total

            oCONCEPTOS.Item("49Y").Exento = 0
            oCONCEPTOS.Item("49Y").Gravado = oCONCEPTOS.Item("49Y").Total - oCONCEPTOS.Item("49Y").Exento

        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fully taxable in the same way as 49Y: the 49Z Total is added to PGR1 with Exento 0.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("49Z").Capturado = True Then

                oCONCEPTOS.Item("49Z").Total = oCONCEPTOS.Item("49Z").Cap1

            End If

            oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Total + oCONCEPTOS.Item("49Z").Total

            oCONCEPTOS.Item("49Z").Exento = 0
            oCONCEPTOS.Item("49Z").Gravado = oCONCEPTOS.Item("49Z").Total - oCONCEPTOS.Item("49Z").Exento

        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No Capturado flag is checked: the first nonzero of Cap1, Cap2 and Cap3 wins, negatives
    ''' included, so Cap1 0, Cap2 150, Cap3 90 gives 150. When all three are zero, the existing
    ''' Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("50").Cap1 <> 0 Then
                oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap1
            ElseIf oCONCEPTOS.Item("50").Cap2 <> 0 Then
                oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap2
            ElseIf oCONCEPTOS.Item("50").Cap3 <> 0 Then
                oCONCEPTOS.Item("50").Total = oCONCEPTOS.Item("50").Cap3
            End If

            oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Total + oCONCEPTOS.Item("50").Total

            oCONCEPTOS.Item("50").Exento = 0
            oCONCEPTOS.Item("50").Gravado = oCONCEPTOS.Item("50").Total - oCONCEPTOS.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("50B").Capturado = True Then

                oCONCEPTOS.Item("50B").Total = oCONCEPTOS.Item("50B").Cap1

            End If

            oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Total + oCONCEPTOS.Item("50B").Total

            oCONCEPTOS.Item("50B").Exento = 0
            oCONCEPTOS.Item("50B").Gravado = oCONCEPTOS.Item("50B").Total - oCONCEPTOS.Item("50B").Exento

        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Neither taxed nor exempt. The Total goes only to NOGR and never to PGR1.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS.Item("56B").Capturado = True Then

                oCONCEPTOS.Item("56B").Total = oCONCEPTOS.Item("56B").Cap1

            End If

            ' NOGR is assigned, not added to, so afterwards it holds only the 56B amount.
            oCONCEPTOS.Item("NOGR").Total = oCONCEPTOS.Item("56B").Total

            oCONCEPTOS.Item("56B").Exento = 0
            oCONCEPTOS.Item("56B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes an extra tax in 51B for the aguinaldo (31) and prima vacacional (31A) when their
    ''' Reglamento is 86. Each amount is scaled to a monthly share and added to a monthly salary;
    ''' the tax increase divided by that share gives a rate, and the rate is applied to the full
    ''' amount. The tax on the plain salary is computed once and reused for both concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oISPT112 As New CLS_IMPUESTOS
        Dim oISPT112_ As New CLS_IMPUESTOS
        Dim oISPT113 As New CLS_IMPUESTOS
        Try

            Dim oCONCEPTOS = mCONCEPTOS
            ' The monthly salary uses the calendar days of the period's starting month:
            ' SueldoDiario 500 in a 28-day February gives 14000.
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim SueldoMensualO112 As Double = mTRABAJADOR.SueldoDiario * DiasMes
            Dim ImpuestoGrabadoPTU As Double
            Dim Impuesto113 As Double
            Dim DE, ImpuestoEventual, Tasa112, Tasa113 As Double
            Dim oDE, BaseMes, oTasa113 As Double

            ImpuestoEventual = 0
            oISPT112.CalculoReglamento113_(SueldoMensualO112)

            '' "AGUINALDO
            If oCONCEPTOS.Item("31").Reglamento = 86 Then

                ' For the aguinaldo, only the part above its exempt entry EX31 is taxed. The prima
                ' vacacional step below uses its full 31A Total.
                DE = oCONCEPTOS.Item("31").Total - oCONCEPTOS.Item("EX31").Total
                ' Example: DE 3650 gives oDE = 3650 / 365 * 30.4 = 304. If the tax rises by 30.4
                ' when 304 is added to the salary, Tasa113 = 0.1 and 365 is added to
                ' ImpuestoEventual.
                oDE = DE / 365 * 30.4 ' elevando a mes

                BaseMes = SueldoMensualO112 + oDE
                ' oISPT113 is reused for both concepts. Its ISPT is read straight after each call,
                ' so the second concept does not see the first one's result.
                oISPT113.CalculoReglamento113_(BaseMes)

                Impuesto113 = oISPT113.ISPT - oISPT112.ISPT
                ' When DE is zero, oDE is zero as well, and this test skips a Double division that
                ' would give NaN or Infinity instead of throwing.
                If oDE <> 0 Then
                    Tasa113 = Impuesto113 / oDE
                    ImpuestoEventual = ImpuestoEventual + (DE * Tasa113)
                Else
                    ImpuestoEventual = ImpuestoEventual + 0
                End If
            Else
                ImpuestoEventual = ImpuestoEventual + 0
            End If

            ''PRIMA VACACIONAL
            If oCONCEPTOS.Item("31A").Reglamento = 86 Then

                DE = oCONCEPTOS.Item("31A").Total
                oDE = DE / 365 * 30.4 ' elevando a mes

                BaseMes = SueldoMensualO112 + oDE
                oISPT113.CalculoReglamento113_(BaseMes)

                Impuesto113 = oISPT113.ISPT - oISPT112.ISPT
                If oDE <> 0 Then
                    Tasa113 = Impuesto113 / oDE
                    ImpuestoEventual = ImpuestoEventual + (DE * Tasa113)
                Else
                    ImpuestoEventual = ImpuestoEventual + 0
                End If
            Else
                ImpuestoEventual = ImpuestoEventual + 0
            End If
            ' Assigned rather than added, so 51B becomes 0 when neither concept is under
            ' reglamento 86. On an exception, 51B keeps its previous value.
            oCONCEPTOS.Item("51B").Total = ImpuestoEventual
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Taxes PGR1 directly with the ISR and subsidy tables named by the period's Tabla_Ispt, with
    ''' no monthly projection. It stores the tax in IMP1, the subsidy in CRED, and the net in 51
    ''' when positive or in 51A when negative. It must run after every method that adds to PGR1.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim oPERIODO As CLS_PERIODO

        Dim Impuesto112 As Double
        Dim Subsidio As Double

        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim PGR1 As Double = oCONCEPTOS.Item("PGR1").Total

            Impuesto112 = 0
            Subsidio = 0

            ' When PGR1 is zero or negative, no table is read and IMP1 and CRED are both set to 0.
            If PGR1 > 0 Then
                Impuesto112 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                Subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
            End If

            oCONCEPTOS.Item("IMP1").Total = Impuesto112
            oCONCEPTOS.Item("CRED").Total = Subsidio

            Dim ISPT111 As Double = oCONCEPTOS.Item("IMP1").Total - oCONCEPTOS.Item("CRED").Total

            ' Example: IMP1 120 and CRED 150 give -30, so 51 = 0 and 51A = -30, keeping the sign.
            ' A net of exactly 0 writes neither entry, so both keep their earlier totals.
            If ISPT111 > 0 Then
                oCONCEPTOS.Item("51").Total = ISPT111
                oCONCEPTOS.Item("51A").Total = 0
            ElseIf ISPT111 < 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = ISPT111
            End If


            ''LO CAPTURADO
            If oCONCEPTOS.Item("51").Capturado Then
                oCONCEPTOS.Item("51A").Total = 0
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If

            End If
            ' Checked after 51, so when both are captured, 51A wins and 51 ends at 0.
            If oCONCEPTOS.Item("51A").Capturado Then
                oCONCEPTOS.Item("51").Total = 0
                If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
                ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
                ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & oTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function


    ''numeral 108
    ''ISPT
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the period's ISR by projecting taxable income to a month, taxing it with the
        ' 113 table and subtracting the 115 subsidy. At month end, or when the month's days are
        ' complete, it charges the month's tax minus what was already accumulated; otherwise it
        ' prorates the monthly tax to the period's days. The net goes to 51 or 51A, and each
        ' captured IMP1, CRED, 51 or 51A replaces its computed value.
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim Impuesto112 As Double
        Dim Subsidio As Double
        Dim DIASDEL_MES_PENDIENTES, dm, dv, dinc, DIAS_MENSUAL As Double
        Dim DIASDEL_MES, DIASDEL_MES_ACU As Double
        Dim DIASTOTAL As Integer
        Dim dpev As Double
        Dim once As Double
        Dim filtro As String
        Dim rowCALCULO As DataRow()
        Dim Acu34, Dias34, Imp34 As Double
        Dim DiasQnal As Integer
        Dim PercepcionDentroMes As Double
        Dim PercepcionCalculoNormal As Double
        Dim dtTABLA_113 As DataTable
        Dim dtTABLA_114 As DataTable
        Dim dtTABLA_115 As DataTable
        Dim PGR3 As Double
        Dim LimiteInferior, CuotaFija, Excedente, ExcedenteMes, ExcedentePeriodo, ExcedenteDias As Double
        Dim CF35x88 As Double
        Dim dias_ As Integer
        Dim oTabla_113 As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_114 As CLS_TABLAS_IMPUESTOS
        Dim oTABLA_115 As CLS_TABLAS_IMPUESTOS
        Dim oPERIODO As CLS_PERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc


        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oANUALES = mANUALES


            ' dpev is the number of days a month is projected to, and the divisor used when
            ' prorating.
            dpev = gPARAMS02.DiasProyecta
            dias_ = oPERIODO.Dias

            ' Month length in payroll days: categories starting with "S" count 7 per sequence, all
            ' others 15, so 4 sequences give 28 and 2 give 30.
            DIASTOTAL = IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 7 * oPERIODO.SecuenciasMes, 15 * oPERIODO.SecuenciasMes)

            If Mid(oPERIODO.Categoria, 1, 1) = "S" Then dias_ = dias_ + 1

            ''*************************************************************************
            ''CALCULA VALORES
            DIASDEL_MES_PENDIENTES = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DFXV").Total + oCONCEPTOS.Item("DIASX").Total ''ya tiene resta, acumulando ausentismo
            DIASDEL_MES_PENDIENTES = DIASDEL_MES_PENDIENTES - (oCONCEPTOS.Item("DAUS").Total + oCONCEPTOS.Item("DINCAP").Total)

            ' The same day count taken from the month's accumulated values of earlier periods,
            ' used below to decide whether the month is complete.
            DIASDEL_MES_ACU = oANUALES.Item("DVIG").AcumuladoMensual + oANUALES.Item("DPEND").AcumuladoMensual + oANUALES.Item("DVAC").AcumuladoMensual + oANUALES.Item("DIASC").AcumuladoMensual + oANUALES.Item("SEPD").AcumuladoMensual + oANUALES.Item("DFXV").AcumuladoMensual + oANUALES.Item("DIASX").AcumuladoMensual ''para sumar en vigentes
            DIASDEL_MES_ACU = DIASDEL_MES_ACU - (oANUALES.Item("DAUS").AcumuladoMensual + oANUALES.Item("DINCAP").AcumuladoMensual)  ''para el pendientes
            ''*************************************************************************

            DIASDEL_MES = DIASDEL_MES_PENDIENTES + DIASDEL_MES_ACU

            If DIASDEL_MES > DIASTOTAL Then
                DIASDEL_MES = DIASTOTAL
            End If

            oCONCEPTOS.Item("IMP1").Total = 0
            oCONCEPTOS.Item("SUBS").Total = 0
            oCONCEPTOS.Item("CRED").Total = 0
            oCONCEPTOS.Item("51").Total = 0
            oCONCEPTOS.Item("51A").Total = 0

            ' Tax is computed only when there is taxable income and this period has payable days.
            ' Otherwise the Else branch leaves IMP1 and CRED at 0 unless they are captured.
            If oCONCEPTOS.Item("PGR1").Total > 0 And DIASDEL_MES_PENDIENTES > 0 Then

                ' At month end, or when the month's days are exceeded, the base is the actual
                ' month total (accumulated PGR1 plus this period). Otherwise it is projected: PGR1
                ' 7500 over 15 days with dpev 30.4 gives 15200.
                If oPERIODO.IsMesFin = True Then
                    PGR3 = IIf(DIASDEL_MES_PENDIENTES > 0, oANUALES.Item("PGR1").AcumuladoMensual + oCONCEPTOS.Item("PGR1").Total, 0)

                Else

                    If (DIASDEL_MES_PENDIENTES + DIASDEL_MES_ACU) > DIASTOTAL Then
                        PGR3 = oCONCEPTOS.Item("PGR1").Total + oANUALES.Item("PGR1").AcumuladoMensual
                    Else
                        PGR3 = IIf(DIASDEL_MES_PENDIENTES > 0, oCONCEPTOS.Item("PGR1").Total / DIASDEL_MES_PENDIENTES * dpev, 0)
                    End If

                End If

                ' A captured PGR1 replaces both the period income and the monthly base, with no
                ' projection. This only happens inside this branch, so the computed PGR1 and the
                ' payable days must already be positive.
                If oCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                    PGR3 = oCONCEPTOS.Item("PGR1").Total
                ElseIf oCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap2
                    PGR3 = oCONCEPTOS.Item("PGR1").Total
                ElseIf oCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap3
                    PGR3 = oCONCEPTOS.Item("PGR1").Total
                End If

                ''***************************************************************************
                oTabla_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR3)
                oTABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR3)
                oTABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR3)

                LimiteInferior = oTabla_113.LimiteInferior
                CuotaFija = oTabla_113.CuotaFija
                ' Excedente is stored as a percentage. Example: LimiteInferior 10000, CuotaFija
                ' 800 and 21.36% with PGR3 15200 give 5200 × 0.2136 + 800 = 1910.72.
                Excedente = oTabla_113.Excedente / 100

                ExcedenteMes = (PGR3 - LimiteInferior) * Excedente + CuotaFija ''mensualización
                ExcedentePeriodo = ExcedenteMes

                ' A complete month charges only the difference from the IMP1 already accumulated
                ' this month. Otherwise the monthly tax is prorated: 1910.72 / 30.4 × 15 is about
                ' 942.79.
                If oPERIODO.IsMesFin = True Then

                    ExcedenteMes = ExcedenteMes - oANUALES.Item("IMP1").AcumuladoMensual

                Else

                    If (DIASDEL_MES_PENDIENTES + DIASDEL_MES_ACU) > DIASTOTAL Then
                        ExcedenteMes = ExcedenteMes - oANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        ExcedenteMes = ExcedenteMes / dpev * DIASDEL_MES_PENDIENTES
                    End If

                End If

                oCONCEPTOS.Item("IMP1").Total = ExcedenteMes
                ' A captured IMP1 takes Cap1 even when Cap1 is zero.
                If oCONCEPTOS.Item("IMP1").Capturado = True Then
                    oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                End If

                ' SUBS stays at zero; the subsidy is carried in CRED only.
                oCONCEPTOS.Item("SUBS").Total = 0 ''se elimina el subsidio (hay que hacer un calculo de nuevo)

                ' The subsidy comes from the 115 row's CuotaFija for the same monthly base, then
                ' gets the same month-end difference or proration as the tax.
                Subsidio = oTABLA_115.CuotaFija
                CF35x88 = Subsidio

                If oPERIODO.IsMesFin = True Then

                    Subsidio = Subsidio - oANUALES.Item("CRED").AcumuladoMensual
                Else
                    If (DIASDEL_MES_PENDIENTES + DIASDEL_MES_ACU) > DIASTOTAL Then
                        Subsidio = Subsidio - oANUALES.Item("CRED").AcumuladoMensual
                    Else
                        Subsidio = Subsidio / dpev * DIASDEL_MES_PENDIENTES
                    End If
                End If

                oCONCEPTOS.Item("CRED").Total = Subsidio

                If oCONCEPTOS.Item("CRED").Capturado = True Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
                End If

            Else
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("SUBS").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0

                If oCONCEPTOS.Item("IMP1").Capturado = True Then
                    oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                End If

                If oCONCEPTOS.Item("CRED").Capturado = True Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
                End If
            End If

            Dim ISPT111 As Double
            ' A positive net goes to 51 and a negative one stays negative in 51A, as in the
            ' SegunTabla method.
            ISPT111 = oCONCEPTOS.Item("IMP1").Total - oCONCEPTOS.Item("CRED").Total

            If ISPT111 > 0 Then
                oCONCEPTOS.Item("51").Total = ISPT111
                oCONCEPTOS.Item("51A").Total = 0
            ElseIf ISPT111 < 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = ISPT111
            End If

            ' Here a captured 51 or 51A takes only Cap1, even when it is zero, and does not clear
            ' the other entry, so both can end nonzero.
            If oCONCEPTOS.Item("51").Capturado = True Then
                oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
            End If

            If oCONCEPTOS.Item("51A").Capturado = True Then
                oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & oTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

#End Region

#End Region
End Class
