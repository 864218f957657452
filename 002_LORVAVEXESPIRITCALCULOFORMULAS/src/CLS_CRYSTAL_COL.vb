' Computes one worker's payroll earnings and day-based discounts for a period, one concept at a
' time, by writing into a shared concept collection rather than returning values. Each method
' looks up its concept by key and uses its Capturado flag and the captured fields Cap1, Cap2 and
' Cap3 to choose the total: an entered amount, an entered day count times SueldoDiario, or a count
' taken from a companion counter concept. It then sets Exento to zero and Gravado to Total. The
' salary, fee, commission and extra-room methods also add their Total into the PGR1 accumulator.
' Day counters such as DNOM, SEPD and DIASF are written on one path and read on another, which
' links the calls. p_01_Sueldo assigns DNOM while p_02_SeptimoDia adds to it, so the salary method
' must run first for both day counts to remain. Every method catches its own exceptions and shows
' them in a message box, so a failing concept keeps its partial values and the caller goes on.
Imports MinetraLogic
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports MinetraLogic.Fechas

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

    Private OPERACION As String

    Public Sub New()
    End Sub


#Region "PERCEPCIONES"


    ''' <summary>
    ''' Salary concept 01. A captured Cap1 is a day count and a captured Cap2 is an amount; with
    ''' neither, the total is zero. When 01 is not captured, the days come from DVIG. In mode "N"
    ''' with a valid vigencia movement, the amount comes from the worker's vig_sueldo_diario instead
    ''' of days times SueldoDiario. Example: SueldoDiario 300 and Cap1 15 give DNOM 15, Total 4500
    ''' and Gravado 4500, and PGR1 grows by 4500.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        Try
            ' These locals refer to the objects passed in, so every assignment through them
            ' changes the caller's worker and concept collection.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim SUELDO_MENSUAL As Double
            Dim SUELDO_DIARIO As Double
            Dim DIAS_VIGENCIA As Integer


            ' Cap1 is checked first, so a captured day count wins over a captured amount; Cap2 is
            ' used only when Cap1 is zero.
            If CONCEPTOS.Item("01").Capturado Then
                If CONCEPTOS.Item("01").Cap1 <> 0 Then
                    'MOVIMIENTO DE DIAS CAPTURADOS EN CAMPO CAP1 DEL CONCEPTO 01 = SUELDO
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                    ' DNOM is assigned, not added to, so any days already stored there in this
                    ' calculation are replaced by the salary days.
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1

                ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                    'MOVIMIENTO DE IMPORTE CAPTURADO EN CAMPO CAP2 DEL CONCEPTO 01 = SUELDO
                    CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                Else
                    'NO HAY DIAS NI CANTIDAD EN EL CONCEPTO 01 = SUELDO
                    CONCEPTOS.Item("01").Total = 0
                End If
            Else
                'EL CONCEPTO 01 = SUELDO NO ES CAPTURADO DIRECTAMENTE

                If CONCEPTOS.Item("DVIG").Capturado Then
                    'SI HAY DIAS DE VIGENCIA CAPTURADOS PARA SER PAGADOS EN NOMINA
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                    ' Both non-captured branches copy DVIG.Total into Cap1, so the day count
                    ' recorded on concept 01 is the validity days even when the amount comes from
                    ' another source.
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                Else
                    'NO SE CAPTURARON DIAS DE VIGENCIAAUTOMATICA EN NOMINA
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                    ' The kardex is loaded onto the worker object before the vigencia check and
                    ' the movement calculation that follow read from that same object.
                    TRABAJADOR.LoadKardexBasico()

                    ' And does not short-circuit, so GetValidaSueldosVigenciaMovimiento runs even
                    ' when modo is not "N"; its result only counts when both sides are true.
                    If TRABAJADOR.GetValidaSueldosVigenciaMovimiento(TRABAJADOR.ClaveCompania.Trim, PERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                        TRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(TRABAJADOR, PERIODO.TipoNomina.ToString.Trim)
                        ' Here the total is whatever vig_sueldo_diario holds after the preceding
                        ' call, with no multiplication by Cap1, while Cap1 still shows the DVIG
                        ' days.
                        CONCEPTOS.Item("01").Total = TRABAJADOR.vig_sueldo_diario
                    Else
                        CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                    End If

                End If
            End If


            ' No part of the salary is treated as exempt, so Gravado ends up equal to Total.
            CONCEPTOS.Item("01").Exento = 0
            CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento
            ' PGR1 is accumulated with +=, so it expects one call per calculation; each call adds
            ' the salary again.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01").Total


        Catch ex As Exception
            ' An exception skips the remaining steps, leaving any Cap1, DNOM or Total already
            ' written and leaving PGR1 without this concept.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fees concept 01A. A captured Cap1 is taken as the amount itself, not as days; otherwise the
    ''' worker's SueldoMensual is paid in full. The total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                ' PGR1 is updated before Exento and Gravado are set; the order does not matter
                ' because only Total is added.
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Assimilated fees concept 01B. Only a captured Cap1 sets the total. When the concept is not
    ''' captured, Total keeps the value it already had in the collection, and that value is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Seventh-day concept 02 is paid at SueldoDiario but is not added to PGR1. When captured, the
    ''' first non-zero of Cap1 (days), Cap2 or Cap3 (amounts) decides the total. When not captured,
    ''' the days come from SEPD according to gPARAMS02.PagoVigencia.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Days are added to DNOM, so they sum with the days p_01_Sueldo stored
                        ' there. SEPD.Total is overwritten with the same days, which the
                        ' non-captured path reads when PagoVigencia is not "NO".
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' This is an exact, case-sensitive match on "NO", which takes the days from
                    ' SEPD.Cap1; any other value uses SEPD.Total. Example: SEPD.Total 2 and
                    ' SueldoDiario 200 give Cap1 2 and Total 400.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Exento is fixed at zero here as well, so the whole seventh-day amount is
                ' reported as Gravado.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified absence 02A is a discount. A captured Cap1 is a day count that is stored in
    ''' DIASF and charged as a negative amount. Captured Cap2 or Cap3 are used with the sign they
    ''' were entered with. Example: Cap1 2 and SueldoDiario 250 give DIASF 2 and Total -500.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Multiplying by -1 turns the days times SueldoDiario into a negative
                        ' amount, unlike the positive paid concepts.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' Without capture, the DIASF days become Cap1 so the count is recorded on the
                    ' concept, and the total is minus days times SueldoDiario.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    If (mCONCEPTOS.Item("DIASF").Total >= 15) Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sick-leave incapacity 02B follows the same rules as 02A, with DINCAP as its day counter.
    ''' Captured days give a negative total and are stored; otherwise the DINCAP days are read back
    ''' and charged the same way.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity incapacity 02C uses the same pattern with DIASM as its day counter. Captured days
    ''' and counter days both give minus days times SueldoDiario, while Cap2 and Cap3 pass through
    ''' unchanged.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Work-risk incapacity 02D is the same discount with DIAST holding the days. Example: DIAST 3
    ''' and SueldoDiario 180, not captured, give Cap1 3 and Total -540.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Permission 02E follows the discount pattern with DIASO as its day counter; each day reduces
    ''' the total by one SueldoDiario.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unpaid permission 02F follows the discount pattern with DIASP as its day counter. When all
    ''' three captured fields are zero, the total is zero and DIASP is left as it was.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Late arrivals 02G count Cap1 and DIASR as whole days at SueldoDiario and discount them;
    ''' nothing here converts hours or minutes.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension 02H follows the discount pattern with DIASS as its day counter, storing captured
    ''' days there before charging them.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid permission 02I. A captured Cap1 is a day count paid at SueldoDiario. Cap2 and Cap3
    ''' keep their entered sign.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        ' The captured days are written to DIASC so the counter matches the days
                        ' that were paid.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    ' Days from DIASC are paid as a positive amount, like a captured day count.
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity permission 02P. When captured, Cap1 itself becomes the total without being
    ''' multiplied by SueldoDiario, and Cap2 and Cap3 are not consulted. When not captured, the DPXP
    ''' days are paid as a positive amount: 5 days at 300 give Cap1 5 and Total 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest in lieu of vacation 02J follows the discount pattern with DIASX as its day counter.
    ''' Captured or counted days both give minus days times SueldoDiario.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then 'Ira el numero de dias capturados en Cap1
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions 03 ignore Capturado, and the first non-zero of Cap1, Cap2 and Cap3 becomes the
    ''' amount. When all three are zero, Total is not reset, so its earlier value is what gets added
    ''' to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra rooms 04. When captured, Cap1 is a room count priced at gPARAMS02.CuartosExtras, plus
    ''' Cap2 as an added amount; 3 rooms at 50 plus Cap2 20 give 170. When not captured, the count
    ''' and cost for the period come from a query, and only the first row of its result is read.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim dt As New DataTable()
        Try

            With mCONCEPTOS
                Dim dr As DataRow
                Dim COSTO_TOTAL_CUARTOS_EXTRAS As Double = 0.0
                Dim TOTAL_CUARTOS As Integer = 0

                ' Clearing the total first means an earlier value never carries over. If the query
                ' returns Nothing, Total stays 0 and Cap1 keeps its previous value.
                .Item("04").Total = 0.0
                If .Item("04").Capturado Then
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2

                Else
                    ' The query gets the company and worker keys, the period's start and end
                    ' dates, the configured price per room and the upper-cased form key.
                    dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If Not dt Is Nothing Then
                        If dt.Rows.Count > 0 Then
                            dr = dt.Rows(0)

                            ' A DBNull column counts as 0, so a row with no cost gives a zero
                            ' total instead of a conversion error.
                            COSTO_TOTAL_CUARTOS_EXTRAS = CDbl(IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0))

                            TOTAL_CUARTOS = CInt(IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0))
                        End If
                        ' These run whenever a table is returned. With no rows, both locals keep
                        ' their initial 0, so Cap1 and Total become zero.
                        .Item("04").Cap1 = TOTAL_CUARTOS
                        .Item("04").Total = COSTO_TOTAL_CUARTOS_EXTRAS

                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With


        Catch ex As Exception
            ' On error the message box appears, and PGR1, Exento and Gravado are not updated for
            ' this concept.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
End Class
