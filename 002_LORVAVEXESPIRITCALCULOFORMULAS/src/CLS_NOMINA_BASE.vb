' Computes one worker's payroll concepts for one period and writes each result into an entry of a
' shared concept collection keyed by codes such as "01", "02A" or "05", rather than returning it.
' Most methods share one shape. When the concept was captured by hand, its Cap1, Cap2 (and for one
' concept Cap3) fields decide the amount; otherwise a day count comes from a companion counter
' entry such as DVIG, SEPD or DIASF and is priced at the worker's SueldoDiario. Captured day
' counts are also written back into those counter entries, so call order matters wherever one
' method reads or adds to a counter another assigns, as with DNOM between the salary and
' seventh-day methods. Every method ends by filling Exento and setting Gravado to Total minus
' Exento, and reports any exception in a message box naming the method, leaving the concept with
' whatever fields were set before the failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DECLARACIONES

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO

    Private OPERACION As String


#Region "INGRESOS"

    ''' <summary>
    ''' SUELDO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Either 0 or 1: the number of days moved from the current wage to the previous wage
            ' when the trust-employee condition below holds.
            Dim vDIASCONFIANZA As Integer
            Dim vSUELDO As Double
            Dim vSUELDO_ANTERIOR As Double

            With mCONCEPTOS
                With .Item("01")

                    ' Captured path: a nonzero Cap1 is a day count priced at SueldoDiario,
                    ' otherwise a nonzero Cap2 is the salary amount itself, and with both zero the
                    ' salary is 0.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            ' DNOM is assigned here but only added to by p_02_SeptimoDia, so if
                            ' this method runs after that one the seventh-day days are overwritten
                            ' instead of summed.
                            mCONCEPTOS.Item("DNOM").Total = .Cap1        '_01_DNOM 29-AGO-2017
                            .Total = mTRABAJADOR.SueldoDiario * .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If

                    Else
                        ' Both branches copy the DVIG total, so Cap1 ends up holding the DVIG day
                        ' count whatever the PagoVigencia setting is.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = mCONCEPTOS.Item("DVIG").Total        '_01_DNOM 29-AGO-2017
                        Else
                            .Cap1 = mCONCEPTOS.Item("DVIG").Total        '_01_DNOM 29-AGO-2017
                        End If

                        ' With a movement inside the period, days are split between two wages:
                        ' DiasMovimiento days at the current SueldoDiario and the remaining DVIG
                        ' days at SalarioAnterior; without one, every DVIG day is paid at the
                        ' current wage.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            vDIASCONFIANZA = 0

                            ' One day shifts from the new wage to the old one only when the period
                            ' category starts with "Q", the period has 16 days, the worker's
                            ' CategoriaFactor is "C", PagoConfianza is on and the period closes
                            ' the month; And evaluates every operand, not short-circuiting.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then
                                vDIASCONFIANZA = 1
                            End If

                            ' Example: DVIG 15, DiasMovimiento 5, SueldoDiario 300,
                            ' SalarioAnterior 250 and no trust day give 5 × 300 = 1500 here and
                            ' (15 − 5) × 250 = 2500 below, Total 4000; with the trust day it
                            ' becomes 4 × 300 = 1200 plus 11 × 250 = 2750, Total 3950.
                            vSUELDO = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - vDIASCONFIANZA)
                            ' The old-wage days are whatever is left of the DVIG count after the
                            ' new-wage days, so both parts together always cover exactly the DVIG
                            ' days.
                            vSUELDO_ANTERIOR = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - vDIASCONFIANZA))
                            .Total = vSUELDO + vSUELDO_ANTERIOR
                        Else
                            ' No movement in the period: Cap1, already set to the DVIG days, is
                            ' priced entirely at the current wage, e.g. 15 × 300 = 4500.
                            .Total = mTRABAJADOR.SueldoDiario * .Cap1
                        End If
                    End If

                    ' Salary is treated as fully taxable, so nothing is exempt and Gravado equals
                    ' Total.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "INGRESOS"

    ''' <summary>
    ''' SEPTIMO DIA
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Seventh-day pay is a day count priced at SueldoDiario, taken either from a captured
            ' entry or from the SEPD counter.
            With mCONCEPTOS.Item("02")

                ' A nonzero captured Cap1 is days, a nonzero Cap2 is the amount itself, and both
                ' zero give 0.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Captured days are added onto DNOM, which p_01_Sueldo assigns, and SEPD's
                        ' Total is overwritten with them so later readers of SEPD see the captured
                        ' count.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1        '_01_DNOM 29-AGO-2017
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                Else


                    ' The PagoVigencia setting chooses the day source: SEPD's Cap1 when it is
                    ' "NO", SEPD's Total otherwise.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        '_01_DNOM 29-AGO-2017
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1 '_01_DNOM 29-AGO-2017
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total '_01_DNOM 29-AGO-2017
                    End If

                    ' Example: 2 seventh days at a SueldoDiario of 300 give a Total of 600.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If

                ' Fully taxable, like the salary: Exento 0 and Gravado equal to Total.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function
#End Region 'INGRESOS SEPTIMO 

#Region "FALTAS INJUSTIFICADAS POR OMISIONES EN REGISTROS"

    ''' <summary>
    ''' FALTAS INJUSTIFICADAS POR OMISIONES EN REGISTROS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Unjustified absences are a deduction, so every path yields a Total of zero or less,
            ' with DIASF as the day counter.
            With mCONCEPTOS.Item("02A")

                If .Capturado Then
                    ' Captured days are stored as DIASF's total before pricing, so anything
                    ' reading DIASF afterwards sees the captured count.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' A captured Cap2 is taken as the deduction amount directly, with its sign
                    ' corrected just below.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0

                    End If

                    ' Forces the deduction sign on hand-entered amounts: a Cap2 of 500 becomes
                    ' −500, while an entry of −500 stays as it is.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    ' Cap1 mirrors the DIASF count so the concept shows its days; example: 2 days
                    ' at 300 give −600.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total '_01_DNOM 29-AGO-2017
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ' Gravado carries the negative amount because Exento is 0.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function
#End Region

#Region "INCAPACIDAD POR ENF Y ACCIDENTES GENERALES "

    ''' <summary>
    ''' INCAPACIDAD POR ENF Y ACCIDENTES GENERALES 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same deduction pattern as p_02A_FaltaInjust, with DINCAP as the day counter shared
            ' with other calculations.
            With mCONCEPTOS.Item("02B")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0

                    End If

                    ' A captured positive amount is flipped, so an entry of 1200 is stored as
                    ' −1200.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    ' Example: 3 DINCAP days at a SueldoDiario of 300 give −900.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total '_01_DNOM 29-AGO-2017
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function
#End Region

#Region "INCAPACIDAD POR MATERNIDAD"

    ''' <summary>
    ''' INCAPACIDAD POR MATERNIDAD
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same deduction pattern as p_02A_FaltaInjust, with DIASM holding the day count.
            With mCONCEPTOS.Item("02C")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0

                    End If

                    ' Any positive captured total is negated, so this concept can only lower the
                    ' period's pay.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total '_01_DNOM 29-AGO-2017
                    ' Example: 7 DIASM days at 300 give −2100, and Cap1 becomes 7.
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function
#End Region

#Region "INCAPACIDAD POR RIESGO DE TRABAJO"

    ''' <summary>
    ''' INCAPACIDAD POR RIESGO DE TRABAJO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same deduction pattern as p_02A_FaltaInjust, with DIAST as the day counter.
            With mCONCEPTOS.Item("02D")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0

                    End If

                    ' Sign correction keeps captured amounts negative, e.g. 450 becomes −450.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total '_01_DNOM 29-AGO-2017
                    ' Example: 4 DIAST days at 250 give −1000.
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function
#End Region

#Region "IMSS PERMISO CONTRIBUCION SOLIDARIO PATC "

    ''' <summary>
    ''' IMSS PERMISO CONTRIBUCION SOLIDARIO PATC 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same deduction pattern as p_02A_FaltaInjust, reading and writing the DIASO counter.
            With mCONCEPTOS.Item("02E")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0

                    End If

                    ' Positive captured totals are turned into deductions here.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total '_01_DNOM 29-AGO-2017
                    ' Example: 1 DIASO day at 300 gives −300.
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function
#End Region

#Region "IMSS PERMISO SIN SUELDO "

    ''' <summary>
    ''' IMSS PERMISO SIN SUELDO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same deduction pattern as p_02A_FaltaInjust, with DIASP as the day counter.
            With mCONCEPTOS.Item("02F")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0

                    End If

                    ' Negates positive captured totals so the permit is always discounted.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total '_01_DNOM 29-AGO-2017
                    ' Example: 5 DIASP days at 200 give −1000.
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function
#End Region

#Region "DIAS DE RETARDOS"

    ''' <summary>
    ''' DIAS DE RETARDOS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same deduction pattern as p_02A_FaltaInjust, with DIASR counting the late days.
            With mCONCEPTOS.Item("02G")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0

                    End If

                    ' A captured 300 is stored as −300; negative entries keep their value.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total '_01_DNOM 29-AGO-2017
                    ' Example: 2 DIASR days at 300 give −600.
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function
#End Region

#Region "DIAS INJUSTIFICADOS POR SUSPENSION DE LABORES"

    ''' <summary>
    ''' DIAS INJUSTIFICADOS POR SUSPENSION DE LABORES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Day-based deduction with DIASS as the counter, but with an extra captured amount
            ' field.
            With mCONCEPTOS.Item("02H")

                ' Unlike the 02A–02G concepts, captured amounts keep the sign they were entered
                ' with, so a Cap2 of 400 stays +400.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ' Cap3 is a third fallback amount, used only when both Cap1 and Cap2 are zero.
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0

                    End If

                Else
                    ' The uncaptured path still deducts, e.g. 3 DIASS days at 300 give −900.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total '_01_DNOM 29-AGO-2017
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function
#End Region

#Region "DIAS DE CAPITULO DE CONVENIO "

    ''' <summary>
    ''' A captured day count is stored in DIASC and priced at the daily wage, as on the uncaptured
    ''' path.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")

                ' Unlike the 02A–02H day concepts, amounts here are added to pay rather than
                ' deducted, and no sign correction is applied.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        ' A nonzero captured Cap2 is the amount itself, used only when Cap1 is
                        ' zero.
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                Else
                    ' Example: 3 DIASC days at 300 give +900.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total '_01_DNOM 29-AGO-2017
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function
#End Region

#Region "PERMISO DE PATERNIDAD "

    ''' <summary>
    ''' DIAS DE PERMISO POR PATERNIDAD
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Paternity leave days are paid, not deducted, and DPXP is the day counter.
            With mCONCEPTOS.Item("02P")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days are stored as DPXP's total so later readers of DPXP see
                        ' the same count.
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0

                    End If

                Else
                    ' Example: 5 DPXP days at 300 give +1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total '_01_DNOM 29-AGO-2017
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

#End Region

#Region "COMISIONES"

    ''' <summary>
    ''' COMISIONES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("03")

                    ' Only a captured concept takes Total from Cap1, which here is an amount
                    ' rather than days; otherwise Total keeps whatever it held before this call
                    ' and is split as it is.
                    If .Capturado Then .Total = .Cap1
                    ' Commissions are fully taxable.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CUARTOS EXTRAS"

    ''' <summary>
    ''' CUARTOS EXTRAS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With .Item("04")
                    ' On the uncaptured path this table is replaced by the lookup result below.
                    Dim dtp_CALCULO As New System.Data.DataTable
                    Dim drw_CALCULO As System.Data.DataRow
                    Dim vSueldo As Double = 0
                    Dim vCantidad As Integer = 0

                    ' Total starts at 0, so an empty captured entry or a failed lookup leaves no
                    ' amount behind.
                    .Total = 0
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            ' A captured Cap1 is a count multiplied by the CuartosExtras
                            ' parameter, e.g. 3 × 150 = 450; a nonzero Cap2 is the amount itself.
                            .Total = .Cap1 * gPARAMS02.CuartosExtras
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    Else
                        '_01_QUINC_(_02_0036)   42FE6106-70BB-CBCA-3995-381E480B5A94 31-JUN-2020
                        dtp_CALCULO = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                        'OBTENER COSTO TOTAL DE LA CONSULTA
                        If dtp_CALCULO IsNot Nothing Then
                            ' Only the first row of the lookup is used: COSTO_TOTAL becomes the
                            ' amount and TOTAL_CUARTOS the count, with DBNull read as 0.
                            If dtp_CALCULO.Rows.Count > 0 Then
                                drw_CALCULO = dtp_CALCULO.Rows(0)
                                vSueldo = IIf(Not IsDBNull(drw_CALCULO.Item("COSTO_TOTAL")), drw_CALCULO.Item("COSTO_TOTAL"), 0)
                                vCantidad = IIf(Not IsDBNull(drw_CALCULO.Item("TOTAL_CUARTOS")), drw_CALCULO.Item("TOTAL_CUARTOS"), 0)
                            End If
                            ' With an empty result both Cap1 and Total become 0; when the lookup
                            ' returns Nothing this assignment is skipped, Cap1 keeps its previous
                            ' value and Total stays 0.
                            .Cap1 = vCantidad
                            .Total = vSueldo
                        End If
                    End If

                    ' Fully taxable: Exento 0 and Gravado equal to Total.
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DIAS PENDIENTES "

    ''' <summary>
    ''' DIAS PENDIENTES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Both the DPEND day counter and the 05 amount are reset so that each call starts
                ' from zero.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' Precedence is a captured DPEND day count first, then a captured 05 amount, then
                ' the automatic calculation from the worker's last movement.
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with Cap1 of 0 leaves both DPEND and 05 at 0.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        .Item("05").Cap1 = .Item("DPEND").Total '  _01_ND_19988 16-JUL-2020
                        ' Example: 4 captured pending days at a SueldoDiario of 300 give 1200.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario  '  _01_ND_19988 16-JUL-2020
                    End If

                Else

                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            ' A captured 05 Cap1 is taken as the amount itself, not as days.
                            .Item("05").Total = .Item("05").Cap1
                        End If

                    Else

                        ' Automatic pending days apply only when nothing was paid in the previous
                        ' period and the last movement code is "A" or "R".
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The movement date must fall within the previous period, both ends
                            ' included.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then


                                ' Counts the days from the movement up to the start of this
                                ' period, e.g. a movement on the 10th and a period starting on the
                                ' 16th give 6 days, which at 300 a day pay 1800.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                                ' A movement dated after the period start gives a negative
                                ' difference, which is clamped to 0 so no negative pay results.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0 ' 19685

                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If

                ' Pending-day pay is fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "REMBOLSO INFONAVIT"

    ''' <summary>
    ''' REMBOLSO INFONAVIT
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("06")

                    ' Only a captured reimbursement takes its amount from Cap1; otherwise Total
                    ' keeps its prior value.
                    If .Capturado Then .Total = .Cap1
                    ' Unlike every other concept here, the whole reimbursement is exempt and
                    ' nothing is taxable.
                    .Exento = .Total
                    .Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

#End Region


End Class
