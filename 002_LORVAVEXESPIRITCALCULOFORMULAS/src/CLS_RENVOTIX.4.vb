' Computes payroll earning concepts for one worker and period by reading each concept's captured
' inputs (Capturado, Cap1 to Cap3) in the shared CLS_COLLECTION_CONCEPTOS and writing Total,
' Exento and Gravado back into that same collection. Most procedures also add to the running sums
' held in concepts PGR1 or PGR2, so they change shared state and a second call for the same
' calculation adds again. The procedures named for aguinaldo and PTU split the amount against a
' ceiling built from the gParams02 daily UMA or minimum wage, record the exempt part in EX30 or
' EX31, and p_30_AGUINALDO_ also subtracts the yearly accumulation read from a second collection.
' Every procedure catches its own exceptions and only shows them in a message box, so the run
' continues with whatever values were already written.
Imports System.Windows.Forms

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO
    '**********************************************************************************
    '**************************** F O R M U L A S *************************************
    '**********************************************************************************
#Region "PROCEDIMIENTOS"

#Region "PERCEPCIONES"

#Region "AYUDAS"
    ''' <summary>
    ''' When Capturado is set, Total is taken straight from Cap1; otherwise the Total already stored
    ''' in the concept is left as it was, because this procedure does not zero it first, and that
    ''' value is still added to PGR1. Exento is forced to 0, so Gravado always equals Total.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                Else

                End If
                ' PGR1 is a running sum shared by several earning procedures; because of +=,
                ' calling this twice in one calculation counts the amount twice.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller gets no signal and any fields
            ' set before the failure keep their values.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same fully taxed pattern as p_27B_AYUDA_GASOLINA_ but for concept 27D, and Total is zeroed
    ''' first, so an uncaptured concept contributes 0 to PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The inner With takes precedence, so every leading-dot .Item below binds to
            ' mCONCEPTOS.
            With mPERIODO
                With mCONCEPTOS
                    .Item("27D").Total = 0
                    If .Item("27D").Capturado = True Then
                        .Item("27D").Total = .Item("27D").Cap1
                    Else

                    End If
                    .Item("PGR1").Total += .Item("27D").Total

                    .Item("27D").Exento = 0
                    .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 27E follows the zero-first pattern: Cap1 when captured, else 0, added to PGR1 and
    ''' fully taxed.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("27E").Total = 0
                    If .Item("27E").Capturado = True Then
                        .Item("27E").Total = .Item("27E").Cap1
                    Else

                    End If
                    .Item("PGR1").Total += .Item("27E").Total

                    .Item("27E").Exento = 0
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 28 follows the zero-first pattern: Cap1 when captured, else 0, added to PGR1 and
    ''' fully taxed.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("28").Total = 0
                    If .Item("28").Capturado = True Then
                        .Item("28").Total = .Item("28").Cap1
                    Else

                    End If
                    .Item("PGR1").Total += .Item("28").Total

                    .Item("28").Exento = 0
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "OTRAS_PERCEPCIONES"
    ''' <summary>
    ''' Concept 29 follows the zero-first pattern: Cap1 when captured, else 0, added to PGR1 and
    ''' fully taxed.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("29").Total = 0
                    If .Item("29").Capturado = True Then
                        .Item("29").Total = .Item("29").Cap1
                    Else

                    End If
                    .Item("PGR1").Total += .Item("29").Total
                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 29B follows the zero-first pattern: Cap1 when captured, else 0, added to PGR1 and
    ''' fully taxed.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mCONCEPTOS
                    .Item("29B").Total = 0
                    If .Item("29B").Capturado = True Then
                        .Item("29B").Total = .Item("29B").Cap1
                    Else

                    End If
                    .Item("PGR1").Total += .Item("29B").Total
                    .Item("29B").Exento = 0
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same concept 29 as p_29_BONO_ but ignores Capturado. The first non-zero value
    ''' among Cap1, Cap2 and Cap3 becomes Total, e.g. Cap1=0, Cap2=500, Cap3=200 gives 500. When all
    ''' three are zero, Total is not reset and keeps its previous value, which is still added to
    ''' PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS

                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                Else


                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "SEPTIMO DIA, AGUINALDO, PTU, GRATIFICACIONES"
    ''' <summary>
    ''' Computes concept 30 and splits it against a 30-day exemption ceiling, reduced by what EX30
    ''' has already accumulated this year in mANUALES. Only the taxed part is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("30").Capturado = True Then

                    ' When the concept is captured, Cap1 counts days and is multiplied by the
                    ' daily salary. Only if Cap1 is zero does Cap2 serve as a ready amount. For
                    ' example, Cap1=15 and SueldoDiario=400 give 6000.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' Without capture the same days-times-salary formula is applied, so an empty
                    ' Cap1 yields 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'Se calcula para quitar lo que se pago en exento
                Dim mLimite As Double

                ' IIf returns Object and evaluates both branches; the result is 30 days of UMA or
                ' of minimum wage, depending on the concept's Exento_UMA flag. gParams02 and
                ' gPARAMS02 are the same identifier because VB names are case-insensitive.
                mLimite = IIf(.Item("30").Exento_UMA = True, gParams02.UMA_Diario * 30, gParams02.SalarioMinimoDf * 30)
                'Buscamos el acumulado por la clave Ex30 que es la que manda siempre para estos conceptos exentos, sino debe ven la clave del cpto
                If CStr(mLimite) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mLimite = 0
                Else
                    mLimite -= mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' Clamps to zero when the year's exempt accumulation already exceeds the ceiling.
                mLimite = IIf(mLimite <= 0, 0, mLimite)

                ' Example with a daily value of 100: the ceiling is 3000; with 1000 accumulated,
                ' 2000 remains. A Total of 2500 gives Exento 2000 and Gravado 500, and adds 500 to
                ' PGR2. A Total of 1800 takes the Else branch, so all 1800 is exempt and nothing
                ' is added.
                If .Item("30").Total > mLimite Then
                    .Item("EX30").Total = mLimite
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mLimite
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Per-payroll variant for concept 30. It caps the exempt part at a flat 30 days of UMA or
    ''' minimum wage without subtracting any yearly accumulation, and it touches neither PGR1 nor
    ''' PGR2. The exempt amount is mirrored into EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR

                With mPERIODO
                    With mCONCEPTOS
                        'Se calcula para quitar lo que se pago en exento
                        Dim mLimite As Double
                        mLimite = IIf(.Item("30").Exento_UMA = True, gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
                        mLimite = mLimite * 30 'completando mes

                        If .Item("30").Capturado = True Then
                            ' Here Cap1 is an amount, not a number of days as in p_30_AGUINALDO_.
                            .Item("30").Total = .Item("30").Cap1

                            'Preguntamos si todopasa a lo gravado o quitamos lo que se tomo en exento
                            If mLimite > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = mLimite
                                .Item("30").Gravado = .Item("30").Total - mLimite
                            End If

                            .Item("EX30").Total = .Item("30").Exento

                        Else
                            ' Days in the month in which the period starts; only a value of 31 can
                            ' trigger the extra day below.
                            Dim x_Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            Dim mDSINT As DataRow()
                            Dim D30 As Integer = 0

                            'Determinar los dias de integracion
                            'Se deben de Integrar dependiendo sus dias de aguinaldo de integrar sueldo y prestaciones
                            Dim mAntiguedad%
                            Dim vSint%
                            Dim d30integracion As Double

                            ' D30 adds one day only when all five tests hold: a 31-day month, a
                            ' period category starting with Q, a period that closes the month, a
                            ' worker type starting with C, and PagoConfianza set. VB's And
                            ' evaluates every operand, so each property is read even after an
                            ' earlier test fails.
                            If x_Dias_Mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                                D30 = 1
                            End If
                            ' Completed years at the period end plus one, so a December hire paid
                            ' in a January period gets 1.
                            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            ' Fetches the integration-table row for the worker type and seniority
                            ' year. Single quotes in the type are doubled so the DataTable.Select
                            ' filter string stays well formed.
                            mDSINT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                            ' With no matching row, d30integracion stays 0, so Total, Exento and
                            ' EX30 all end up 0.
                            If mDSINT.Length > 0 Then
                                vSint = CInt(mDSINT(0).Item("dias_aguinaldo"))
                                ' Turns the table's yearly days into a per-day factor, e.g. 15 /
                                ' 365 ≈ 0.041096.
                                d30integracion = vSint / 365
                            End If

                            ' Cap1 is overwritten with the computed factor, so after this call it
                            ' no longer holds the entered value.
                            .Item("30").Cap1 = d30integracion

                            ' Example: a factor of 15/365 with DNOM 15, DPEND 0, D30 1 and
                            ' SueldoDiario 500 gives 0.041096 × 16 × 500 ≈ 328.77.
                            .Item("30").Total = d30integracion * (.Item("DNOM").Total + .Item("DPEND").Total + D30) * mTRABAJADOR.SueldoDiario

                            'Preguntamos si todopasa a lo gravado o quitamos lo que se tomo en exento
                            If mLimite > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = mLimite
                                .Item("30").Gravado = .Item("30").Total - mLimite
                            End If

                            .Item("EX30").Total = .Item("30").Exento

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    'PTU 
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 31 uses the first non-zero value among Cap1, Cap2 and Cap3 when captured, or 0
        ' if all are zero. When it is not captured, the stored Total is kept and still split
        ' below.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("31").Capturado = True Then

                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        Else

                        End If

                        'Se calcula para quitar lo que se pago en exento
                        Dim mLimite As Double
                        ' The ceiling is 15 days of UMA or minimum wage and, unlike in
                        ' p_30_AGUINALDO_, it is not reduced by any yearly accumulation.
                        mLimite = IIf(.Item("31").Exento_UMA = True, gParams02.UMA_Diario * 15, gParams02.SalarioMinimoDf * 15)

                        ' Example with a daily value of 100: the ceiling is 1500. A Total of 4000
                        ' gives EX31 and Exento of 1500 and Gravado of 2500, and adds 2500 to
                        ' PGR2.
                        If .Item("31").Total > mLimite Then
                            .Item("EX31").Total = mLimite
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = mLimite
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 31A follows the same pattern as p_27B_AYUDA_GASOLINA_: without capture, the stored
    ''' Total is kept, then added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                Else

                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, concept 32B takes Cap1, or else Cap2, as Total, and 0 if both are zero; when
    ''' not captured, the stored Total is kept. The whole amount goes to PGR2 rather than PGR1 and
    ''' is fully taxed.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then

                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                Else

                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ESTIMULOS"
    ''' <summary>
    ''' Computes concept 40 through the reference mCPTO, so every assignment lands on the
    ''' collection's object. The result is fully taxed and is added to neither PGR1 nor PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCPTO As CLS_CONCEPTO
        Try

            With mTRABAJADOR
                ' The daily base is UMA only when the concept's AplicaUma text is exactly "SI";
                ' otherwise it is the minimum wage.
                Dim x_UMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
                Dim mSDO As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
                Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total

                ' Upper bound for a computed premium: the daily base times the days in DNOM, e.g.
                ' 100 × 15 = 1500.
                Dim mLimite As Double = x_UMA * mDNOM
                mCPTO = mCONCEPTOS.Item("40")
                With mCPTO
                    ' Captured values are used as given and skip the mLimite cap, which applies
                    ' only in the computed branch.
                    If mCPTO.Capturado Then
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
                        ' For category C, a positive Cp multiplies the daily base by the days
                        ' worked (DVIG minus DAUS); otherwise a positive Cc is used as a flat
                        ' amount. If neither is positive, Total is not assigned and keeps its
                        ' previous value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = x_UMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                ' Example: base 100, Sp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 ×
                                ' 13 = 130.
                                .Total = x_UMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Sc is prorated over 15 days: Sc 300 with 13 days worked gives
                                ' 260.
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' Caps the result at the DNOM-based limit. With DNOM 0 the limit is 0, so
                        ' any non-negative computed premium becomes 0.
                        If .Total >= mLimite Then
                            .Total = mLimite
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B takes a captured Cap1 as is. Otherwise it assigns fixed amounts by company,
    ''' branch and job-code prefix. The result is added to PGR1 and fully taxed, and workers
    ''' matching none of the codes keep the Total already stored.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado = True Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        Dim x_inasistencia As Double
                        '-----CONCEPTOS A GRAVAR-----------------------------
                        'CALCULAR INASISTENCIA
                        x_inasistencia = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        ' Absences are DAUS minus DIAST, floored at 0; e.g. DAUS 2 and DIAST 1
                        ' leave 1.
                        x_inasistencia = IIf(x_inasistencia < 0, 0, x_inasistencia)
                        '--------------------------------------------------

                        '-----PARA FLETEROS Y TRAILEROS-----------------------------'-----------------------------'-----------------------------
                        '--CALCULAR INCENTIVO DE PUNTUALIDAD--
                        '--SI FALTA UN DIA A LA QUINCENA SIN AUTORIZACION, SE DESCUENTA TODO--------------------
                        If (.ClaveCompania.Trim = "001") And (Mid(.ClavePuesto.Trim, 1, 3)) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If (.ClaveCompania.Trim = "001") And (Mid(.ClavePuesto.Trim, 1, 3)) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If (.ClaveCompania.Trim = "001") And (Mid(.ClavePuesto.Trim, 1, 2)) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        'SI FALTA UN DIA A LA QUINCENA SIN AUTORIZACION, SE DESCUENTA TODO--------------------
                        If (.ClaveCompania.Trim = "001") And ((Mid(.ClavePuesto.Trim, 1, 3)) = "188" Or (Mid(.ClavePuesto.Trim, 1, 2)) = "32" Or (Mid(.ClavePuesto.Trim, 1, 3)) = "187") Then
                            If x_inasistencia > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If
                        '-----------------------------
                        '-----XPRESS-----------------------------'-----------------------------'-----------------------------
                        If (.ClaveCompania.Trim = "005") And (.ClaveSucursal.Trim = "012") And (Mid(.ClavePuesto.Trim, 1, 3)) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                        '------------------------------------------------------------------------
                    End If
                    ' Runs for both the captured and computed branches, so a captured Cap1 is also
                    ' added to PGR1.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                End With 'mTRABAJADOR
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad, but for concept 41 and the PremioAsistencia
    ''' parameters. For non-C categories the prorated Sc is checked before the Sp multiplier, the
    ''' reverse of p_40's order, so Sc wins when both are positive.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCPTO As CLS_CONCEPTO
        Try

            ' Uses the same choice of daily base and the same DNOM-based cap as
            ' p_40_PremioPuntualidad.
            Dim x_UMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
            Dim mSDO As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
            Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total

            Dim mLimite As Double = x_UMA * mDNOM
            With mTRABAJADOR
                mCPTO = mCONCEPTOS.Item("41")

                With mCPTO
                    If mCPTO.Capturado Then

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

                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = x_UMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc

                            End If

                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then

                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then

                                .Total = x_UMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' Example: Sc 300 with DVIG 15 and DAUS 0 gives 300; with a base of 100
                        ' and DNOM 2, the cap of 200 lowers it to 200.
                        If .Total >= mLimite Then
                            .Total = mLimite
                        End If

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region

#End Region 'PERCEPCIONES

#End Region 'PROCEDIMIENTOS
End Class
