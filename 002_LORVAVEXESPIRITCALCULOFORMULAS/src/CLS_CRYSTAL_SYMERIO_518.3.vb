' Calculates individual payroll concepts for one worker and writes each concept's Total, Exento
' and Gravado back into the shared concept collection, which is keyed by concept code. Most
' methods follow the same path: take a captured amount (Cap1, Cap2) or derive one from
' SueldoDiario, add it to accumulator concepts such as PGR1, EX10, EXEN, EX17, EX18 or EX19, then
' split it against a cap built from gPARAMS02's UMA_Diario or SalarioMinimoDf. Because
' accumulators are incremented, each method must run once per calculation. p_10C reads the Exento
' of concepts 10, 17 and 18, so those must be computed before it. Every method catches its own
' exceptions and shows them in a message box rather than rethrowing.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO.File
Imports System.Math
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.UTILERIAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.INTERFAZ_FUNCTIONS
Imports LORVAVEX.ESPIRIT.CALCULO.VB6Format

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

#Region "SUBS"
    ''' <summary>
    ''' Returns a five-slot array: 0 is double pay (SueldoDiario × 2 × Dias), 1 is the amount exempt
    ''' in this call, 2 the rest of the pay, and 3 the running exempt total including AcumEx. Slot 4
    ''' is never set, so it stays 0. The cap is Topo × 5 × nExentos. For example, with SueldoDiario
    ''' 300, Dias 1, Topo 100, nExentos 1 and AcumEx 250, the cap is 500 and slot 0 is 600. Half of
    ''' that, 300, fits under the cap, but 250 + 300 exceeds 500, so slot 1 becomes 250 and slot 3
    ''' becomes 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double,
        ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO
        Dim Topo As Double
        Dim Exentas As Double
        Dim vrRes(0 To 4) As Double
        Try
            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO
            ' With zero or negative days the array comes back all zeros; after an exception the
            ' function returns Nothing.
            If Dias > 0 Then
                ' The flag chooses the base for the exemption cap, either the daily UMA or the
                ' minimum daily wage.
                Topo = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Exentas = Topo * 5 * nExentos
                vrRes(0) = mTRABAJADORc.SueldoDiario * 2 * Dias
                ' A worker earning at or below the minimum daily wage has the whole double pay
                ' exempt, ignoring the cap at this step.
                If mTRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    vrRes(1) = vrRes(0)
                    vrRes(3) = vrRes(0)
                Else
                    If vrRes(0) / 2 <= Exentas Then
                        vrRes(1) = vrRes(0) / 2
                        vrRes(2) = vrRes(0) / 2
                        vrRes(3) = vrRes(0) / 2
                    Else
                        vrRes(1) = Exentas
                        vrRes(2) = vrRes(0) - Exentas
                        vrRes(3) = Exentas
                    End If
                End If
                ' Limits the exemption to what is left of the cap after earlier exemptions
                ' (AcumEx), and never lets it drop below zero.
                If AcumEx + vrRes(3) > Exentas Then
                    vrRes(1) = Exentas - AcumEx
                    If vrRes(1) < 0 Then vrRes(1) = 0
                    vrRes(3) = Exentas
                Else
                    vrRes(3) = AcumEx + vrRes(3)
                End If
            End If
            Return vrRes
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the nExentos argument is ignored and recomputed
    ''' from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO
        Dim Topo As Double
        Dim Exentas As Double
        Dim vrRes(0 To 4) As Double
        Try
            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO
            If Dias > 0 Then
                Topo = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds days up to a whole count: Dias 2.5 gives 3 and Dias 2 gives 2, so the cap
                ' becomes Topo × 5 × 3 in the first case.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                Exentas = Topo * 5 * nExentos
                vrRes(0) = mTRABAJADORc.SueldoDiario * 2 * Dias
                If mTRABAJADORc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    vrRes(1) = vrRes(0)
                    vrRes(3) = vrRes(0)
                Else
                    If vrRes(0) / 2 <= Exentas Then
                        vrRes(1) = vrRes(0) / 2
                        vrRes(2) = vrRes(0) / 2
                        vrRes(3) = vrRes(0) / 2
                    Else
                        vrRes(1) = Exentas
                        vrRes(2) = vrRes(0) - Exentas
                        vrRes(3) = Exentas
                    End If
                End If
                If AcumEx + vrRes(3) > Exentas Then
                    vrRes(1) = Exentas - AcumEx
                    If vrRes(1) < 0 Then vrRes(1) = 0
                    vrRes(3) = Exentas
                Else
                    vrRes(3) = AcumEx + vrRes(3)
                End If
            End If
            Return vrRes
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Calculo de Horas Dobles"
    ''' <summary>
    ''' The captured Cap1 replaces Total only when the concept is marked captured; otherwise the
    ''' existing Total is kept. The amount is added to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim jC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            If jC.Item("10C").Capturado Then
                ' Pays double the hourly rate, counting a day as seven hours. For example, Cap1 3
                ' and SueldoDiario 350 give 3 × 50 × 2 = 300.
                jC.Item("10C").Total = jC.Item("10C").Cap1 * (mTRABAJADORc.SueldoDiario / 7) * 2
                jC.Item("10C").Exento = 0
                jC.Item("10C").Gravado = 0
                ' Here the UMA is chosen by the text "SI" in AplicaUma. p_19 uses the Exento_UMA
                ' property instead.
                Dim Topo As Double = IIf(jC.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Exentas As Double = Topo * 5
                Dim AcumEx As Double
                If jC.Item("10C").Total <> 0 Then
                    ' Unlike the SUB_ helpers, the full-exemption test compares the daily salary
                    ' against Topo itself rather than against the minimum wage.
                    If mTRABAJADORc.SueldoDiario <= Topo Then
                        jC.Item("10C").Exento = jC.Item("10C").Total
                        jC.Item("10C").Gravado = 0
                    Else
                        ' Half the amount is exempt up to five Topo. For example, with Topo 100 a
                        ' Total of 1200 gives Exento 500 and Gravado 700.
                        If jC.Item("10C").Total / 2 <= Exentas Then
                            jC.Item("10C").Exento = jC.Item("10C").Total / 2
                            jC.Item("10C").Gravado = jC.Item("10C").Total / 2
                        Else
                            jC.Item("10C").Exento = Exentas
                            jC.Item("10C").Gravado = jC.Item("10C").Total - Exentas
                        End If
                        ' If the exemptions already given to concepts 10, 17 and 18 together
                        ' exceed the cap, none of 10C is exempt. Those concepts must already be
                        ' computed for this check to mean anything.
                        AcumEx = jC.Item("10").Exento + jC.Item("17").Exento + jC.Item("18").Exento
                        If AcumEx > Exentas Then
                            jC.Item("10C").Exento = 0
                            jC.Item("10C").Gravado = jC.Item("10C").Total
                        End If
                    End If
                    ' Only the final exemption is added to both exemption accumulators.
                    jC.Item("EX10").Total += jC.Item("10C").Exento
                    jC.Item("EXEN").Total += jC.Item("10C").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Calculo Compensaciones"
    ''' <summary>
    ''' Copies the captured Cap1 into Total, adds it to PGR1 and marks it all as taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim jTrabajadorC As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim nTotalAnt As Double = 0
            Dim NDVAC As Double = 0
            Dim NMEST As Double = False
            Dim xCalcularCompe As Boolean = False

            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim jC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim nDias, Total, Acumulado As Double
            Dim AcumEx As Double
            Dim DVIG, DVAC, DPEND, Porciento As Double
            Dim MontoExentoDVIG As Double
            Dim MontoExentoDVAC As Double
            Dim MontoExentoDPEND As Double
            Dim MontoTotalDVIG As Double
            Dim MontoTotalDVAC As Double
            Dim MontoTotalDPEND As Double
            Dim RemanenteDVAC As Double

            ' The cap base is chosen from AplicaUma before any branch, so it applies both to
            ' computed amounts and to captured ones.
            Dim Topo As Double = IIf(jC.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim dias As Integer = mPERIODOc.Dias
            Dim PGratCal As Double
            Total = 0
            ' Total is reset to zero first, so workers outside the listed companies end with a
            ' zero Total and untouched Exento and Gravado.
            jC.Item("13").Total = Total
            ' The amount is calculated only for these five company keys.
            If mTRABAJADORc.ClaveCompania.Trim = "001" Or mTRABAJADORc.ClaveCompania.Trim = "002" Or mTRABAJADORc.ClaveCompania.Trim = "003" Or mTRABAJADORc.ClaveCompania.Trim = "004" Or mTRABAJADORc.ClaveCompania.Trim = "005" Then
                ' A captured non-zero Cap1 is used as a fixed amount. A captured Cap1 of zero with
                ' Cap3 = 1, or no capture at all, triggers the calculation. Any other captured
                ' case yields zero.
                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        Total = mCONCEPTOS.Item("13").Total
                    ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                        xCalcularCompe = True
                    Else
                        Total = 0
                        mCONCEPTOS.Item("13").Total = Total
                    End If
                Else
                    xCalcularCompe = True
                End If
                If xCalcularCompe Then
                    ' Single quotes in the worker key are doubled so that the DataTable.Select
                    ' filter expression stays well-formed.
                    Dim dtRow() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim COMP_EJECUTIVA As Boolean = False
                    Dim DIASAC As Double = 0
                    Dim DIASPEND As Double = 0
                    Dim DIASCAP As Double = 0

                    ' Only the first matching row is read. A missing row or a DBNull value means
                    ' no executive compensation is paid.
                    If dtRow.Length > 0 Then COMP_EJECUTIVA = IIf(Not IsDBNull(dtRow(0)("COMP_EJECUTIVA")), dtRow(0)("COMP_EJECUTIVA"), False)

                    If COMP_EJECUTIVA = True Then
                        ' Only a whole entry of the list matches, and a blank key none.
                        ' Exiting here also skips setting Exento and Gravado.
                        If mTRABAJADORc.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Microsoft.VisualBasic.Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADORc.ClaveDepartamento.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        If mTRABAJADORc.ClavePuesto.Trim <> "" AndAlso InStr("," & Microsoft.VisualBasic.Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADORc.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        DVIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                        ' Extra day counts are gathered from other concepts' Totals, and the
                        ' absences in DAUS are subtracted below.
                        DIASAC = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                        DPEND = mCONCEPTOS.Item("DAUS").Total

                        ' The day base is DVIG + DVAC + DIASC + DPEND − DAUS + DIASO. A negative
                        ' result is clamped to 0, which gives a zero amount.
                        DVIG = mCONCEPTOS.Item("DVIG").Total + DIASAC - DPEND

                        DVIG += mCONCEPTOS.Item("DIASO").Total

                        If DVIG <= 0 Then DVIG = 0


                        PGratCal = 13 / 100
                        ' This simplifies to Topo × 1.3 × days. For example, with Topo 100 and 15
                        ' days the cap is 1950. A SueldoDiario of 1200 would give 1200 × 0.13 × 15
                        ' = 2340, so the cap of 1950 is paid.
                        Dim TopeCompensacion As Double = Topo * 10 * 30 * (13 / 100) / 30 * DVIG
                        Total = mTRABAJADORc.SueldoDiario * (13 / 100) * DVIG
                        If Total > TopeCompensacion Then Total = TopeCompensacion
                        ' The computed amount is also kept in Cap2 alongside Total.
                        mCONCEPTOS.Item("13").Cap2 = Total
                        mCONCEPTOS.Item("13").Total = Total
                    End If
                End If
                ' The whole amount is taxed. Unlike 13A, it is not added to PGR1 here.
                jC.Item("13").Exento = 0
                jC.Item("13").Gravado = Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured Cap1 into Total, adds it to PGR1 and marks it all as taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim jTrabajadorC As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike its neighbours, this uses a non-zero Cap1 rather than the Capturado flag to decide
    ''' whether to override Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim jTrabajadorC As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Calculo de Turnos Dobles"
    ''' <summary>
    ''' Cap1 counts days paid at twice SueldoDiario, and Cap2 is then added as a flat amount. For
    ''' example, Cap1 2 with SueldoDiario 300 and Cap2 50 gives 1250, all of it taxed and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured with a zero Cap1, the day-based part is forced to zero; either way
                ' Cap2 is still added below.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "EXENTOS"
    '----------------------------> FONACOT
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    ' A non-zero Cap1 is read as a number of days at SueldoDiario; otherwise Cap2
                    ' is used as a direct amount.
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * (mTRABAJADORc.SueldoDiario)
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Compensacion Gratificaciones"
    ''' <summary>
    ''' Captured Cap1 replaces Total, then Cap2 is always added on top. The sum goes to PGR1 and is
    ''' fully taxed.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim jTrabajadorC As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Compensacion Pago Temporal"
    ''' <summary>
    ''' Same pattern as 16A: captured Cap1, plus Cap2, added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim jTrabajadorC As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Trabajo en dia festivo"
    ''' <summary>
    ''' Same pattern as 16A: captured Cap1, plus Cap2, added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim jTrabajadorC As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Trabajo en descanso"
    ''' <summary>
    ''' Total is always recomputed as Cap1 days at double SueldoDiario plus Cap2, whether or not the
    ''' concept is captured.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim jTrabajadorC As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim Topo As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                .Item("17").Total = .Item("17").Cap1 * jTrabajadorC.SueldoDiario * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                ' Half the amount is exempt, up to five Topo for fewer than two days and ten Topo
                ' otherwise. For example, with Topo 100, Cap1 3, SueldoDiario 400 and Cap2 0,
                ' Total is 2400; half of that, 1200, exceeds 1000, so Exento is 1000 and Gravado
                ' is 1400.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > Topo * 5 Then
                        .Item("17").Exento = Topo * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > Topo * 10 Then
                        .Item("17").Exento = Topo * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is assigned rather than incremented, so it holds only this concept's
                ' exemption.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_17_FESTIVOTRABAJADO_ for concept 18: the same formula and the same five- or
    ''' ten-Topo cap, with the exemption written to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim jTrabajadorC As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim Topo As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                .Item("18").Total = .Item("18").Cap1 * jTrabajadorC.SueldoDiario * 2 + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > Topo * 5 Then
                        .Item("18").Exento = Topo * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > Topo * 10 Then
                        .Item("18").Exento = Topo * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Calculo de Prima Dominical"
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim jC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Cap2 takes precedence over Cap1. The Cap2 path skips all the exclusion checks that
            ' apply to the Cap1 path.
            If jC.Item("19").Cap1 <> 0 Or jC.Item("19").Cap2 <> 0 Or jC.Item("19").Capturado Then
                If jC.Item("19").Cap2 <> 0 Then
                    ' Each day pays SueldoDiario times the PrimaDominical factor, and up to one
                    ' Topoc per day is exempt. For example, if the factor were 0.25, two days at
                    ' 400 would give 200; against a Topoc of 100 the cap is 200, so everything is
                    ' exempt.
                    jC.Item("19").Total = jC.Item("19").Cap2 * mTRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Topoc As Double = IIf(jC.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If jC.Item("19").Total > Topoc * jC.Item("19").Cap2 Then
                        jC.Item("EX19").Total = Topoc * jC.Item("19").Cap2
                        jC.Item("19").Exento = Topoc * jC.Item("19").Cap2
                        jC.Item("19").Gravado = jC.Item("19").Total - jC.Item("19").Exento
                    Else
                        jC.Item("EX19").Total = jC.Item("19").Total
                        jC.Item("19").Exento = jC.Item("19").Total
                        jC.Item("19").Gravado = jC.Item("19").Total - jC.Item("19").Exento
                    End If
                ElseIf jC.Item("19").Cap1 <> 0 Then
                    '---- NO A QUIEN OMITIR ----
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADORc.TipoTrabajador.Trim & ",") <> 0 Then
                        ' Excluded workers get Capturado cleared and the function ends before
                        ' Total, Exento or EX19 are touched, so any earlier values remain.
                        jC.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADORc.ClaveDepartamento.Trim & ",") <> 0 Then
                        jC.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADORc.ClavePuesto.Trim & ",") <> 0 Then
                        jC.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' Workers whose rest day is Sunday are also excluded. The comparison is exact
                    ' and case-sensitive against "DOMINGO".
                    If mTRABAJADORc.Descanso1.Trim = "DOMINGO" Or mTRABAJADORc.Descanso2.Trim = "DOMINGO" Then
                        jC.Item("19").Capturado = False
                        Exit Function
                    End If
                    jC.Item("19").Total = jC.Item("19").Cap1 * mTRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim Topoc As Double = IIf(jC.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exemption is capped at one Topoc per day, and EX19 is assigned the same
                    ' value as Exento.
                    If jC.Item("19").Total > Topoc * jC.Item("19").Cap1 Then
                        jC.Item("EX19").Total = Topoc * jC.Item("19").Cap1
                        jC.Item("19").Exento = Topoc * jC.Item("19").Cap1
                        jC.Item("19").Gravado = jC.Item("19").Total - jC.Item("19").Exento
                    Else
                        jC.Item("EX19").Total = jC.Item("19").Total
                        jC.Item("19").Exento = jC.Item("19").Total
                        jC.Item("19").Gravado = jC.Item("19").Total - jC.Item("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
