' Computes payroll deduction concepts for one worker, each function filling the Total of one
' concept keyed by its code in the shared mCONCEPTOS collection, whose concept objects are changed
' in place. Most functions copy the first nonzero captured amount, checking Cap1, then Cap2, then
' Cap3. A few add fallbacks: code 68 can copy code 45, code 71 is derived from annual
' accumulations, and code 72 from the DVIG total and the worker's day counts. d_AJUS_AJUSTES_
' reads TOTA or CHEQ and DEDU, so it only gives a meaningful result after those totals are filled.
' Every function catches its own exceptions and shows them in a message box, and none sets a
' return value, so each returns Nothing.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports CLIENTE_ADMINISTRATIVOS

Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the Total of concept 67 from captured values; the worker, period and saldos arguments
    ''' are not read here.
    ''' </summary>
    Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins: with Cap1 = 0, Cap2 = 150 and Cap3 = 90, Total
                ' becomes 150. If all three are zero, none of the branches runs and Total keeps
                ' whatever it held before this call.
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            ' After an exception the failure is only shown to the user, and any Total already
            ' written for concept 67 is kept.
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    '********************************************************************************************************
    'Nombre:            d_68_ValesDespensa
    '********************************************************************************************************
    Function d_68_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Sets concept 68 from captured values, or copies the Total of concept 45 when nothing was
        ' captured. Concept 68 is also written by d_68_DESC_VENTAS_, so whichever of the two runs
        ' last decides its Total.
        Try
            Dim VALE As CLS_CONCEPTO
            ' VALE refers to the concept object held in the collection, so assigning VALE.Total
            ' changes the collection's entry.
            VALE = mCONCEPTOS.Item("68")
            ' Capturado separates two rules: a captured concept takes its value only from Cap1 to
            ' Cap3, and an uncaptured one falls back to concept 45.
            If VALE.Capturado Then
                If VALE.Cap1 <> 0 Then
                    VALE.Total = VALE.Cap1
                ElseIf VALE.Cap2 <> 0 Then
                    VALE.Total = VALE.Cap2
                ElseIf VALE.Cap3 <> 0 Then
                    VALE.Total = VALE.Cap3
                Else
                    ' A captured concept whose three captures are all zero is forced to 0 rather
                    ' than keeping an earlier Total.
                    VALE.Total = 0
                End If
            Else
                ' Only a positive concept-45 Total is copied: for 45 = 320, Total becomes 320.
                ' With 45 at zero or negative, concept 68 keeps its previous Total.
                If mCONCEPTOS.Item("45").Total > 0 Then
                    VALE.Total = mCONCEPTOS.Item("45").Total
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_68_ValesDespensa : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Writes concept 68 by the plain Cap1 to Cap3 priority. It ignores Capturado and has no
    ''' concept-45 fallback, and it leaves Total unchanged when all three captures are zero.
    ''' </summary>
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    'd_69_OTRAS_DEDUCCIONES_
    Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 69 takes the first nonzero of Cap1, Cap2 and Cap3. When all three are zero, its
        ' Total is left untouched.
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    'd_70_CXC_EMPLEADOS
    Function d_70_CXC_EMPLEADOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets concept 70 only when it was captured, and then clears its exempt and taxable parts.
        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            '' INIZIALIZZO VARIABILI
            mCONCEPTO = mCONCEPTOS.Item("70")

            '' VERIFICO SE IL CONCETTO E' STATO CAPTURATO
            If mCONCEPTO.Capturado = True Then

                ' Same priority as the other concepts, Cap1 before Cap2 before Cap3. A captured
                ' concept with all captures at zero gets Total 0.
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

            End If
            ' Exento and Gravado are zeroed whether or not the concept was captured. An uncaptured
            ' concept 70 therefore keeps its old Total but loses any split into exempt and taxable
            ' parts.
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_70_CXC_EMPLEADOS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 71 from captures, or otherwise from annual accumulations in mACUMULADOS.
    ''' This function takes a CLS_TRABAJADOR, not the CLS_TRABAJADORc used by its neighbours, so its
    ''' caller must pass that type.
    ''' </summary>
    Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR

                With mCONCEPTOS

                    ' Or evaluates both sides, and either one selects Cap1. A captured concept
                    ' therefore takes Cap1 even when Cap1 is 0: with Capturado true, Cap1 = 0 and
                    ' Cap2 = 500, Total becomes 0.
                    If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                        .Item("71").Total = .Item("71").Cap1
                    ElseIf .Item("71").Cap2 <> 0 Then
                        .Item("71").Total = .Item("71").Cap2
                    ElseIf .Item("71").Cap3 <> 0 Then
                        .Item("71").Total = .Item("71").Cap3
                    Else

                        ' Runs when the concept is not captured and every capture is zero. Total
                        ' is twice the annual accumulation of 54, minus the annual accumulations
                        ' of 71, 44 and 44A. Example: 54 = 1000, 71 = 300, 44 = 200, 44A = 100
                        ' gives 2000 − 300 − 200 − 100 = 1400.
                        .Item("71").Total = mACUMULADOS.Item("54").AcumuladoAnual * 2 - mACUMULADOS.Item("71").AcumuladoAnual - mACUMULADOS.Item("44").AcumuladoAnual - mACUMULADOS.Item("44A").AcumuladoAnual

                    End If

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''@CODIGO : 72, TRANSPORTE
    Function d_72_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets concept 72 from captures when captured, and otherwise derives it from the DVIG
        ' total and the worker's permission, absence and incapacity days.
        Try

            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO
                ' mCONCEPTO and .Item("72") refer to the same concept; the first is used only to
                ' read Capturado.
                mCONCEPTO = mCONCEPTOS.Item("72")
                ' A captured concept whose three captures are all zero keeps its previous Total,
                ' because there is no Else here.
                If mCONCEPTO.Capturado Then
                    If .Item("72").Cap1 <> 0 Then
                        .Item("72").Total = .Item("72").Cap1
                    ElseIf .Item("72").Cap2 <> 0 Then
                        .Item("72").Total = .Item("72").Cap2
                    ElseIf .Item("72").Cap3 <> 0 Then
                        .Item("72").Total = .Item("72").Cap3
                    End If
                Else
                    ' The DVIG total must already have been computed for this worker. When it is
                    ' zero or below, the day formula is skipped.
                    If .Item("DVIG").Total > 0 Then
                        ' Permission days add to the DVIG count, while absence and incapacity days
                        ' subtract, and the result is halved. Example: DVIG 15, permiso 1,
                        ' ausentismo 2, incapacidad 0 gives (15 + 1 − 2 − 0) / 2 = 7. The division
                        ' is floating-point, so an odd sum gives a half, as in 13 / 2 = 6.5.
                        .Item("72").Total = (.Item("DVIG").Total + mTRABAJADOR.DiasPermiso - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad) / 2
                    Else
                        ' An uncaptured concept with no positive DVIG total is set to 0
                        ' explicitly, so no earlier value survives.
                        .Item("72").Total = 0
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_72_TRANSPORTE() : " & ex.Message)
        End Try
    End Function

    ''@CODIGO : 81, DESCUENTO_GAFFETE

    Function d_81_DESCUENTO_GAFFETE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("81").Cap1 <> 0 Then
                    .Item("81").Total = .Item("81").Cap1
                ElseIf .Item("81").Cap2 <> 0 Then
                    .Item("81").Total = .Item("81").Cap2
                ElseIf .Item("81").Cap3 <> 0 Then
                    .Item("81").Total = .Item("81").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_DESCUENTO_GAFFETE() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 81A, TARJETA_SALUD_

    Function d_81A_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 81A is filled by the same first-nonzero capture rule. The worker and the period
        ' play no part in it.
        Try


            With mCONCEPTOS
                If .Item("81A").Cap1 <> 0 Then
                    .Item("81A").Total = .Item("81A").Cap1
                ElseIf .Item("81A").Cap2 <> 0 Then
                    .Item("81A").Total = .Item("81A").Cap2
                ElseIf .Item("81A").Cap3 <> 0 Then
                    .Item("81A").Total = .Item("81A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81A_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 81B, ANTICIPO_DE_NOMINA
    Function d_81B_AnticipoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets concept 81B from captures only when it was captured. Like d_70_CXC_EMPLEADOS, it
        ' forces a Total of 0 when every capture is zero.
        Try


            Dim VALE As CLS_CONCEPTO
            VALE = mCONCEPTOS.Item("81B")
            If VALE.Capturado Then
                If VALE.Cap1 <> 0 Then
                    VALE.Total = VALE.Cap1
                ElseIf VALE.Cap2 <> 0 Then
                    VALE.Total = VALE.Cap2
                ElseIf VALE.Cap3 <> 0 Then
                    VALE.Total = VALE.Cap3
                Else
                    VALE.Total = 0
                End If
            Else

            End If
            ' The exempt and taxable parts are cleared on every pass, captured or not. An
            ' uncaptured 81B keeps its Total with both parts set to zero.
            VALE.Exento = 0
            VALE.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_81B_AnticipoNomina : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82, Responsabilidad
    Function d_82_Responsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82 uses the captured-only rule: first nonzero of Cap1 to Cap3, or 0 if all are
        ' zero, and nothing when not captured.
        Try


            Dim VALE As CLS_CONCEPTO
            VALE = mCONCEPTOS.Item("82")
            If VALE.Capturado Then
                If VALE.Cap1 <> 0 Then
                    VALE.Total = VALE.Cap1
                ElseIf VALE.Cap2 <> 0 Then
                    VALE.Total = VALE.Cap2
                ElseIf VALE.Cap3 <> 0 Then
                    VALE.Total = VALE.Cap3
                Else
                    VALE.Total = 0
                End If
            Else

            End If
            ' As in 81B, Exento and Gravado end at zero whatever path was taken above.
            VALE.Exento = 0
            VALE.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_82_Responsabilidad : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82A, UNIFORMES_

    Function d_82A_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82A takes the first nonzero capture, and its Total stays as it was if all three
        ' are zero.
        Try


            With mCONCEPTOS

                If .Item("82A").Cap1 <> 0 Then
                    .Item("82A").Total = .Item("82A").Cap1
                ElseIf .Item("82A").Cap2 <> 0 Then
                    .Item("82A").Total = .Item("82A").Cap2
                ElseIf .Item("82A").Cap3 <> 0 Then
                    .Item("82A").Total = .Item("82A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82A_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82B, GORROS_
    Function d_82B_GORROS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82B follows the same first-nonzero rule, without a Capturado check.
        Try


            With mCONCEPTOS

                If .Item("82B").Cap1 <> 0 Then
                    .Item("82B").Total = .Item("82B").Cap1
                ElseIf .Item("82B").Cap2 <> 0 Then
                    .Item("82B").Total = .Item("82B").Cap2
                ElseIf .Item("82B").Cap3 <> 0 Then
                    .Item("82B").Total = .Item("82B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82B_GORROS_() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82C, EPO_TRAB

    Function d_82C_EPO_TRAB(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82C takes the first nonzero of Cap1 to Cap3, and keeps its Total when none is
        ' set.
        Try


            With mCONCEPTOS

                If .Item("82C").Cap1 <> 0 Then
                    .Item("82C").Total = .Item("82C").Cap1
                ElseIf .Item("82C").Cap2 <> 0 Then
                    .Item("82C").Total = .Item("82C").Cap2
                ElseIf .Item("82C").Cap3 <> 0 Then
                    .Item("82C").Total = .Item("82C").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82C_GORROS_() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82D, CUCHILLO
    Function d_82D_CUCHILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82D follows the same priority; an all-zero capture leaves Total unchanged.
        Try


            With mCONCEPTOS

                If .Item("82D").Cap1 <> 0 Then
                    .Item("82D").Total = .Item("82D").Cap1
                ElseIf .Item("82D").Cap2 <> 0 Then
                    .Item("82D").Total = .Item("82D").Cap2
                ElseIf .Item("82D").Cap3 <> 0 Then
                    .Item("82D").Total = .Item("82D").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82D_CUCHILLO() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82E, TERMOMETR0S
    Function d_82E_TERMOMETR0S(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82E takes Cap1, else Cap2, else Cap3, skipping zeros, and changes nothing if all
        ' are zero.
        Try


            With mCONCEPTOS

                If .Item("82E").Cap1 <> 0 Then
                    .Item("82E").Total = .Item("82E").Cap1
                ElseIf .Item("82E").Cap2 <> 0 Then
                    .Item("82E").Total = .Item("82E").Cap2
                ElseIf .Item("82E").Cap3 <> 0 Then
                    .Item("82E").Total = .Item("82E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82E_TERMOMETR0S() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82F, VASOS
    Function d_82F_VASOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82F follows the same three-level capture priority, with no derived fallback.
        Try


            With mCONCEPTOS

                If .Item("82F").Cap1 <> 0 Then
                    .Item("82F").Total = .Item("82F").Cap1
                ElseIf .Item("82F").Cap2 <> 0 Then
                    .Item("82F").Total = .Item("82F").Cap2
                ElseIf .Item("82F").Cap3 <> 0 Then
                    .Item("82F").Total = .Item("82F").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82F_VASOS() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82G, JALADOR
    Function d_82G_JALADOR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82G takes the first nonzero capture, and its previous Total stays when all are
        ' zero.
        Try


            With mCONCEPTOS

                If .Item("82G").Cap1 <> 0 Then
                    .Item("82G").Total = .Item("82G").Cap1
                ElseIf .Item("82G").Cap2 <> 0 Then
                    .Item("82G").Total = .Item("82G").Cap2
                ElseIf .Item("82G").Cap3 <> 0 Then
                    .Item("82G").Total = .Item("82G").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82G_JALADOR() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82H, MISCELANEO
    Function d_82H_MISCELANEO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82H follows the same rule: for Cap1 = 0, Cap2 = 0 and Cap3 = 75, Total becomes
        ' 75.
        Try


            With mCONCEPTOS

                If .Item("82H").Cap1 <> 0 Then
                    .Item("82H").Total = .Item("82H").Cap1
                ElseIf .Item("82H").Cap2 <> 0 Then
                    .Item("82H").Total = .Item("82H").Cap2
                ElseIf .Item("82H").Cap3 <> 0 Then
                    .Item("82H").Total = .Item("82H").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82H_MISCELANEO() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82I, GAFETE
    Function d_82I_GAFETE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82I takes the first nonzero of Cap1 to Cap3 and ignores Capturado.
        Try


            With mCONCEPTOS

                If .Item("82I").Cap1 <> 0 Then
                    .Item("82I").Total = .Item("82I").Cap1
                ElseIf .Item("82I").Cap2 <> 0 Then
                    .Item("82I").Total = .Item("82I").Cap2
                ElseIf .Item("82I").Cap3 <> 0 Then
                    .Item("82I").Total = .Item("82I").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82I_GAFETE() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82J, CANDADO
    Function d_82J_CANDADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82J follows the same priority, and an all-zero capture keeps its earlier Total.
        Try


            With mCONCEPTOS

                If .Item("82J").Cap1 <> 0 Then
                    .Item("82J").Total = .Item("82J").Cap1
                ElseIf .Item("82J").Cap2 <> 0 Then
                    .Item("82J").Total = .Item("82J").Cap2
                ElseIf .Item("82J").Cap3 <> 0 Then
                    .Item("82J").Total = .Item("82J").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82J_CANDADO() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 82K, ALCOHOLIMETRO
    Function d_82K_ALCOHOLIMETRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 82K takes the first nonzero capture; nothing is written when all three are zero.
        Try


            With mCONCEPTOS

                If .Item("82K").Cap1 <> 0 Then
                    .Item("82K").Total = .Item("82K").Cap1
                ElseIf .Item("82K").Cap2 <> 0 Then
                    .Item("82K").Total = .Item("82K").Cap2
                ElseIf .Item("82K").Cap3 <> 0 Then
                    .Item("82K").Total = .Item("82K").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82K_ALCOHOLIMETRO() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 83B,DTO_OFTALMOLOGO
    Function d_83B_DTO_OFTALMOLOGO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 83B follows the same Cap1 to Cap3 priority, with no fallback value.
        Try


            With mCONCEPTOS

                If .Item("83B").Cap1 <> 0 Then
                    .Item("83B").Total = .Item("83B").Cap1
                ElseIf .Item("83B").Cap2 <> 0 Then
                    .Item("83B").Total = .Item("83B").Cap2
                ElseIf .Item("83B").Cap3 <> 0 Then
                    .Item("83B").Total = .Item("83B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_83B_DTO_OFTALMOLOGO() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 83C, DTO_DENTISTA
    Function d_83C_DTO_DENTISTA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 83C takes the first nonzero capture and otherwise leaves its Total as it was.
        Try


            With mCONCEPTOS

                If .Item("83C").Cap1 <> 0 Then
                    .Item("83C").Total = .Item("83C").Cap1
                ElseIf .Item("83C").Cap2 <> 0 Then
                    .Item("83C").Total = .Item("83C").Cap2
                ElseIf .Item("83C").Cap3 <> 0 Then
                    .Item("83C").Total = .Item("83C").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_83C_DTO_DENTISTA() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 83D, TARJETA_SALUD
    Function d_83D_TARJETA_SALUD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 83D follows the same three-level priority. It is a separate concept from 81A, so
        ' the two Totals are set independently.
        Try


            With mCONCEPTOS

                If .Item("83D").Cap1 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap1
                ElseIf .Item("83D").Cap2 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap2
                ElseIf .Item("83D").Cap3 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_83D_TARJETA_SALUD() : " & ex.Message)
        End Try
    End Function
    ''@CODIGO : 83E, LLAMADA_TEL_
    Function d_83E_LLAMADA_TEL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 83E takes the first nonzero of Cap1 to Cap3 and is the last capture-only concept
        ' before the rounding adjustment.
        Try


            With mCONCEPTOS

                If .Item("83E").Cap1 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap1
                ElseIf .Item("83E").Cap2 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap2
                ElseIf .Item("83E").Cap3 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_83E_LLAMADA_TEL() : " & ex.Message)
        End Try
    End Function


    ''AJUSTES_ : 88

    Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rounds the net pay down to a whole amount and books the fraction as the AJUS adjustment,
        ' adding it to DEDU. Cash workers use the TOTA total and all others use CHEQ. AUX is an
        ' Integer, so a truncated amount outside the Int32 range raises an overflow, which the
        ' Catch reports.
        Dim AUX As Integer
        Try


            With mCONCEPTOS

                ' The test trims and upper-cases TipoPago, so " efectivo " counts as cash. Any
                ' other text, including an empty string, takes the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then  '' ES EFECTIVO

                    ' Decimal.Truncate drops the fraction toward zero. Example: TOTA 1234.56 plus
                    ' AJUSTE_anterior 0.30 is 1234.86, and AUX becomes 1234. For a negative sum
                    ' such as −10.4, AUX becomes −10.
                    AUX = Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    ' AJUS takes the fraction cut off, 1234.86 − 1234 = 0.86, or −0.4 in the
                    ' negative case. It must be computed before the next line overwrites TOTA,
                    ' because it reads the original total.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - AUX
                    ' TOTA now holds only the whole amount. The earlier adjustment carried in
                    ' AJUSTE_anterior has been folded into it and into AJUS.
                    .Item("TOTA").Total = AUX

                    ' DEDU grows by the same fraction, so TOTA plus AJUS still equals the original
                    ' total plus the carried adjustment.
                    .Item("DEDU").Total += .Item("AJUS").Total

                Else

                    ' Same truncation for non-cash workers, applied to the CHEQ total. For
                    ' example, CHEQ 980.25 with AJUSTE_anterior 0 gives AUX 980 and AJUS 0.25.
                    AUX = Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - AUX
                    .Item("CHEQ").Total = AUX

                    ' As in the cash branch, the fraction removed from CHEQ is added to DEDU.
                    ' Calling this function twice would add a second AJUS to DEDU.
                    .Item("DEDU").Total += .Item("AJUS").Total

                End If
            End With
        Catch ex As Exception
            ' If the exception comes after AJUS or TOTA/CHEQ were assigned, those changes stay in
            ' the collection.
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
End Class
