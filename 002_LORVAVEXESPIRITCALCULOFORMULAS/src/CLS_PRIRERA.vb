' Computes one worker's perception concepts for a pay period by reading and writing entries of a
' shared concepts collection keyed by code strings. Every formula takes the same six arguments and
' follows one pattern. When the concept is flagged Capturado, its Cap1, Cap2 or Cap3 value, tested
' as nonzero, decides the Total. Otherwise the Total is derived from day counters held in other
' concepts, such as DVIG, SEPD, DIASF or DPXP, multiplied by the worker's SueldoDiario. Formulas
' also write back into counters such as DNOM, SEPD and DIASF, so one formula's output feeds
' another and the calling order matters; concepts 01, 03 and 05 add their Total into PGR1.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.Collection
Imports LORVAVEX.ESPIRIT.ENTIDADES
Imports Minetra.Tools.WinControls.FRM_MsgBox

Partial Public Class CLS_PRIRERA : Implements I_FORMULARIO

    Private OPERACION As String

#Region "Formulas P Percepciones"

    ''' <summary>
    ''' Computes base salary concept 01. A captured Cap1 is a day count: it overwrites DNOM.Total
    ''' and is multiplied by SueldoDiario. A captured Cap2 is taken as the amount itself. When not
    ''' captured, the days come from DVIG.Total. If the worker had a movement inside the period,
    ''' those days are split between the current daily salary and SalarioAnterior. The result is
    ''' added into PGR1, so calling this twice for one worker doubles its share of PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mTRABAJADOR
                Dim COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO
                Dim PRIMERO_ANTERIOR As Integer
                Dim CNT_SUELDO As Double
                Dim CNT_PRIMASEM_ANTERIOR As Double

                ' Cap1 and Cap2 are tested as numbers converted to Boolean, so any nonzero value
                ' counts as set and Cap1 takes precedence over Cap2.
                If COL("01").Capturado Then
                    If COL("01").Cap1 Then 'Dias capturados o periodo no completo
                        ' DNOM is overwritten here, while p_02_SeptimoDia adds to it, so this
                        ' formula has to run before p_02 for captured seventh-day days to survive
                        ' in DNOM.
                        COL("DNOM").Total = COL("01").Cap1
                        COL("01").Total = .SueldoDiario * COL("01").Cap1
                    ElseIf COL("01").Cap2 Then
                        COL("01").Total = COL("01").Cap2
                    Else
                        COL("01").Total = 0
                    End If
                Else
                    ' Both branches load Cap1 from DVIG.Total, so PagoVigencia does not change the
                    ' outcome of this step.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        COL("01").Cap1 = COL("DVIG").Total 'Dias capturados o completo
                    Else
                        COL("01").Cap1 = COL("DVIG").Total 'Dias capturados o completo
                    End If


                    ' Worked example: SueldoDiario 300, DiasMovimiento 5, SalarioAnterior 250,
                    ' DVIG 15 and PRIMERO_ANTERIOR 0 give 300*5 = 1500 plus 250*(15-5) = 2500, a
                    ' Total of 4000.
                    If .MovimientoEnPeriodoActual(mTRABAJADOR, PER.FechaInicial, PER.FechaFinal) Then
                        'CALCULO PARA pagos normales si hay faltas en primera
                        PRIMERO_ANTERIOR = 0
                        ' PRIMERO_ANTERIOR becomes 1 only when all five tests hold: category
                        ' starting with Q, a 16-day period, CategoriaFactor C, PagoConfianza set
                        ' and IsMesFin. And does not short-circuit, so every operand is evaluated.
                        ' With 1, the example above becomes 300*4 = 1200 plus 250*11 = 2750,
                        ' giving 3950.
                        If Mid(PER.Categoria, 1, 1) = "Q" And PER.Dias = 16 And .CategoriaFactor = "C" And gPARAMS02.PagoConfianza And PER.IsMesFin Then
                            PRIMERO_ANTERIOR = 1 'inicio la quincena con un dia de falta
                        End If
                        ' The DiasMovimiento days, less PRIMERO_ANTERIOR, are priced at the
                        ' current SueldoDiario, and the remaining vigencia days at
                        ' SalarioAnterior.
                        CNT_PRIMASEM_ANTERIOR = .SueldoDiario * (.DiasMovimiento - PRIMERO_ANTERIOR)
                        CNT_SUELDO = .SalarioAnterior * (COL("DVIG").Total - (.DiasMovimiento - PRIMERO_ANTERIOR))
                        COL("01").Total = CNT_PRIMASEM_ANTERIOR + CNT_SUELDO
                    Else
                        ' Without a movement in the period, every vigencia day is paid at the
                        ' current daily salary.
                        COL("01").Total = .SueldoDiario * COL("01").Cap1
                    End If
                End If

                ' No part of the salary is exempt, so the whole Total is taxable.
                COL("01").Exento = 0
                COL("01").Gravado = COL("01").Total - COL("01").Exento

                ' PGR1 is a running sum fed with +=, so it has to be zero before the first formula
                ' of a worker's run.
                With COL("PGR1") : .Total += COL("01").Total : End With

            End With
            ' Results live in the collection; the returned Object carries nothing. After a caught
            ' error the function also ends with Nothing.
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes seventh-day concept 02. A captured Cap1 is days priced at SueldoDiario; those days
    ''' are added to DNOM and copied into SEPD.Total. A captured Cap2 or Cap3 is used as the amount.
    ''' Example: Cap1 1 with SueldoDiario 300 gives Total 300 and raises DNOM by 1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02")
            If CON.Capturado Then
                If CON.Cap1 Then
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("DNOM").Total += CON.Cap1
                    mCONCEPTOS("SEPD").Total = CON.Cap1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                ' When PagoVigencia is NO the days come from SEPD.Cap1, otherwise from SEPD.Total
                ' as it stands before this formula runs.
                If gPARAMS02.PagoVigencia = "NO" Then
                    CON.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    CON.Cap1 = mCONCEPTOS("SEPD").Total
                End If
                CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Unlike 01, 03 and 05, this concept is not added to PGR1.
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = (mCONCEPTOS("02").Total) - (mCONCEPTOS("02").Exento)

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Deducts concept 02A as a negative Total. A captured Cap1 is a day count stored in
    ''' DIASF.Total and priced at SueldoDiario times -1. Cap2 or Cap3 is taken as entered, without
    ''' changing its sign, and leaves DIASF untouched. Example: 2 days at 300 gives -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02A")

            If CON.Capturado Then
                If CON.Cap1 Then
                    mCONCEPTOS("DIASF").Total = CON.Cap1
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                ' Cap1 is filled from DIASF so the day count appears on the concept even when
                ' nothing was captured; whatever set DIASF earlier drives the deduction.
                CON.Cap1 = mCONCEPTOS("DIASF").Total
                CON.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same day-counter pattern as p_02A for concept 02B, with DINCAP as the counter; the Total is
    ''' the negative of days times SueldoDiario.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02B")
            If CON.Capturado Then
                If CON.Cap1 Then
                    mCONCEPTOS("DINCAP").Total = CON.Cap1
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                CON.Cap1 = mCONCEPTOS("DINCAP").Total
                CON.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 02C with DIASM as the counter. A captured Cap1 of 3 with SueldoDiario 250
    ''' gives -750.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02C")
            If CON.Capturado Then
                If CON.Cap1 Then
                    mCONCEPTOS("DIASM").Total = CON.Cap1
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                CON.Cap1 = mCONCEPTOS("DIASM").Total
                CON.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 02D with DIAST as the counter. Cap2 and Cap3 bypass the counter and are
    ''' used as given amounts, so DIAST keeps its prior value in those cases.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02D")
            If CON.Capturado Then
                If CON.Cap1 Then
                    mCONCEPTOS("DIAST").Total = CON.Cap1
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                CON.Cap1 = mCONCEPTOS("DIAST").Total
                CON.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 02E with DIASO as the day counter, producing a negative Total from days
    ''' times SueldoDiario.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02E")
            If CON.Capturado Then
                If CON.Cap1 Then
                    mCONCEPTOS("DIASO").Total = CON.Cap1
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                CON.Cap1 = mCONCEPTOS("DIASO").Total
                CON.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 02F with DIASP as the day counter; a captured Cap1 overwrites DIASP.Total
    ''' before pricing.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02F")
            If CON.Capturado Then
                If CON.Cap1 Then
                    mCONCEPTOS("DIASP").Total = CON.Cap1
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                CON.Cap1 = mCONCEPTOS("DIASP").Total
                CON.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 02G with DIASR as the day counter, negated days times SueldoDiario when
    ''' priced from days.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02G")
            If CON.Capturado Then
                If CON.Cap1 Then
                    mCONCEPTOS("DIASR").Total = CON.Cap1
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                CON.Cap1 = mCONCEPTOS("DIASR").Total
                CON.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 02H with DIASS as the day counter; Cap2 and Cap3 amounts are stored as
    ''' entered.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02H")
            If CON.Capturado Then
                If CON.Cap1 Then
                    mCONCEPTOS("DIASS").Total = CON.Cap1
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                CON.Cap1 = mCONCEPTOS("DIASS").Total
                CON.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02I, with DIASC as the day counter. A captured Cap1 is stored in DIASC and priced as
    ''' negative days times SueldoDiario; Cap2 or Cap3 is used as entered.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02I")
            If CON.Capturado Then
                If CON.Cap1 Then
                    mCONCEPTOS("DIASC").Total = CON.Cap1
                    CON.Total = CON.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CON.Cap2 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                ' This branch multiplies DIASC.Total by SueldoDiario without the -1 factor, so the
                ' Total carries the sign of DIASC.Total.
                CON.Cap1 = mCONCEPTOS("DIASC").Total
                CON.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            CON.Exento = 0
            CON.Gravado = CON.Total - CON.Exento
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02P: a captured Cap1 is taken as the amount itself, not as days, and Cap2 and Cap3
    ''' are not consulted. Otherwise DPXP.Total days are priced at SueldoDiario with a positive
    ''' sign. Return sits after the Try, so Nothing comes back whether or not an error was shown.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CON = mCONCEPTOS("02P")
            If CON.Capturado Then
                If CON.Cap1 Then
                    CON.Total = CON.Cap1
                Else
                    CON.Total = 0
                End If
            Else
                CON.Cap1 = mCONCEPTOS("DPXP").Total
                CON.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            CON.Exento = 0

            CON.Gravado = CON.Total - CON.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Concept 03 takes the first nonzero of Cap1, Cap2 and Cap3 as its Total, without checking
    ''' Capturado. If all three are zero, the Total is not reset: it keeps the value it already
    ''' held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("03").Cap1 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Concept 04 is priced only when captured: Cap1 units times gPARAMS02.CuartosExtras, plus Cap2
    ''' as an added amount. Example: Cap1 3, CuartosExtras 50 and Cap2 20 give 170.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim PER As CLS_PERIODO = mPERIODO

                ' Clearing first means an uncaptured 04 ends with Total 0 rather than a leftover
                ' value.
                .Item("04").Total = 0

                If .Item("04").Capturado Then
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                End If

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Pays pending days as concept 05, with DPEND holding the day count. A captured DPEND.Cap1
    ''' sets the days directly. Otherwise days are computed only for a worker with PercPeriodoAnt of
    ''' 0 whose UltimoMovimiento is A or R and whose FechaUltimoMov falls within the previous
    ''' period's dates.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' DPEND is cleared first, so it stays zero when no branch assigns it. Concept 05
                ' itself is not cleared and keeps whatever Total it already held.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then

                    If .Item("DPEND").Cap1 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts calendar days from the movement date to
                        ' the period start. A movement on the 10th and a period starting on the
                        ' 16th give 6 days, which at SueldoDiario 300 is 1800. A negative result
                        ' is clamped to 0.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' Inside this one-line With the implicit target is the PGR1 concept, so mCONCEPTOS
                ' is named explicitly to reach concept 05.
                With .Item("PGR1") : .Total += mCONCEPTOS.Item("05").Total : End With

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Concept 06 takes Cap1 as its Total when captured and is fully exempt: Exento equals Total
    ''' and Gravado is zero. When not captured, the existing Total is kept and still classified as
    ''' exempt. Nothing is added to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
        Return Nothing
    End Function

#End Region

End Class
