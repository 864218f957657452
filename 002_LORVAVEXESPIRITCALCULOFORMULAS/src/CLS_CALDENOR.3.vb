' Computes payroll concept amounts for one worker and period: overtime, compensations, double
' shifts, holidays and rest days worked, Sunday premium and vacations. Each method reads its
' concept from the shared concept collection by code, sets Total from the captured values Cap1,
' Cap2 and Cap3 or from the worker's daily wage, and then splits Total into Exento and Gravado.
' Several methods add to running totals such as PGR1, EXEN and EX10 with +=, so calling one twice
' for the same worker counts it twice. Order matters too, because p_10C_HORAS_EXTRAS_FIJAS_ reads
' the Exento already set on concepts 10, 17 and 18. Each method catches its own exceptions and
' shows them in a message box, which can leave a concept half updated.
Option Strict Off
Option Explicit On


Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.clsCOLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS_NOM
Imports System
Imports System.Windows
Imports LORVAVEX.ESPIRIT.CLS_SALDOS_COLLECTION

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Runs only when concept 10C is captured; otherwise its Total, Exento and Gravado keep their
    ''' earlier values. Like every method here it is declared without a return type and returns
    ''' nothing, so callers use it only for what it writes into the collections.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mP_ As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mSalMin As Double
            Dim mTopeExencionSin As Double
            With mP_

                If mCONC("10C").Capturado Then
                    ' Cap1 units are paid at one seventh of the daily wage, doubled. For example,
                    ' a daily wage of 350 and Cap1 of 3 give 3 × 50 × 2 = 300.
                    mCONC("10C").Total = mCONC("10C").Cap1 * (mTRAB.SueldoDiario / 7) * 2
                    mCONC("10C").Exento = 0
                    mCONC("10C").Gravado = 0

                    ' The exemption cap is five times the minimum wage that GetSalarioMinimo_
                    ' returns for this worker and period.
                    mSalMin = GetSalarioMinimo_(mTRAB, mP_)
                    mTopeExencionSin = mSalMin * 5
                    If mCONC("10C").Total <> 0 Then
                        ' A worker earning the minimum wage or less gets the whole amount exempt,
                        ' with no cap applied.
                        If mTRAB.SueldoDiario <= mSalMin Then
                            mCONC("10C").Exento = mCONC("10C").Total
                            mCONC("10C").Gravado = 0
                        Else
                            ' Above the minimum wage, half the amount is exempt up to the cap.
                            ' With a minimum wage of 200 the cap is 1000: a Total of 300 splits
                            ' 150/150, while a Total of 2400 has half (1200) over the cap, so
                            ' Exento is 1000 and Gravado is 1400.
                            If (mCONC("10C").Total / 2) <= mTopeExencionSin Then
                                mCONC("10C").Exento = mCONC("10C").Total / 2
                                mCONC("10C").Gravado = mCONC("10C").Total / 2
                            Else
                                mCONC("10C").Exento = mTopeExencionSin
                                mCONC("10C").Gravado = mCONC("10C").Total - mTopeExencionSin
                            End If
                            ' If the exempt parts already set on concepts 10, 17 and 18 together
                            ' exceed the cap, 10C loses its exemption entirely. Those concepts
                            ' must be computed before this method for the check to see their
                            ' values.
                            Dim sHrsFijas As Double = mCONC("10").Exento + mCONC("17").Exento + mCONC("18").Exento
                            If (sHrsFijas > mTopeExencionSin) Then
                                mCONC("10C").Exento = 0
                                mCONC("10C").Gravado = mCONC("10C").Total
                            End If
                        End If
                        ' Reached in both wage branches, so the exempt part is always added to
                        ' EX10 and EXEN when Total is nonzero.
                        mCONC("EX10").Total += mCONC("10C").Exento
                        mCONC("EXEN").Total += mCONC("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is taken from Cap1; otherwise it keeps whatever it held on entry.
    ''' Either way that Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mCONC("12").Capturado) Then mCONC("12").Total = mCONC("12").Cap1

            mCONC("PGR1").Total += mCONC("12").Total
            mCONC("12").Exento = 0
            mCONC("12").Gravado = mCONC("12").Total - mCONC("12").Exento
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only for workers of companies "001" to "005". For any other company, Total is set to
    ''' zero and Exento and Gravado are left untouched. A captured nonzero Cap1 is paid as given. A
    ''' zero Cap1 with Cap3 equal to 1, or no capture at all, switches to the automatic calculation.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCE_Asigso As Double = 0
            Dim mCE_Asignada As Double = 0

            Dim mEVALDIRECTOR As Boolean = False
            With mPERIODO

                Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim s As String

                Dim mCE_Sueldo As Double
                ' The minimum wage here comes straight from gPARAMS02.SalarioMinimoDf, not from
                ' GetSalarioMinimo_ as in the other methods.
                Dim mSalMin As Double = gPARAMS02.SalarioMinimoDf
                Dim mDiasPeriodo As Integer = .Dias

                mCE_Sueldo = 0
                ' Total is zeroed before any branch, so every path that computes nothing ends with
                ' a zero amount.
                mCONC("13").Total = mCE_Sueldo

                If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

                    If mCONCEPTOS("13").Capturado Then
                        If mCONCEPTOS("13").Cap1 <> 0 Then

                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            mCE_Sueldo = mCONCEPTOS("13").Total

                        Else
                            'Si no viene valor y tiene el flag modo automatico
                            If mCONCEPTOS("13").Cap3 = 1 Then
                                ' Cap3 equal to 1 is the flag that asks for the automatic amount
                                ' when Cap1 is zero.
                                mEVALDIRECTOR = True
                            Else
                                mCE_Sueldo = 0
                                mCONCEPTOS("13").Total = mCE_Sueldo
                            End If
                        End If
                    Else
                        ' An uncaptured concept is always evaluated automatically.
                        mEVALDIRECTOR = True
                    End If

                    If mEVALDIRECTOR Then

                        Dim mDatosExtras() As DataRow
                        ' Single quotes in the worker key are doubled so they cannot end the
                        ' quoted literal in the DataTable filter. Only the first matching row is
                        ' read.
                        mDatosExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim m13Ejecutivo As Boolean = False
                        If mDatosExtras.Length > 0 Then
                            ' A DBNull flag counts as False, as does a worker with no row in the
                            ' extra-data table.
                            m13Ejecutivo = IIf(Not IsDBNull(mDatosExtras(0).Item("COMP_EJECUTIVA")), mDatosExtras(0).Item("COMP_EJECUTIVA"), False)
                        End If
                        ' When the worker is not flagged, mCE_Sueldo stays zero, so the
                        ' assignments at the end leave Exento and Gravado at zero as well.
                        If m13Ejecutivo Then

                            ' Whole comma-separated entries are matched, as in p_19. Exento and
                            ' Gravado are cleared first, since leaving here skips the assignments
                            ' below, with Total already zero.
                            mCONC("13").Exento = 0
                            mCONC("13").Gravado = 0
                            ' For example, a list "3,12" becomes ",3,12,", which contains ",12,"
                            ' for department 12 but not for department 2.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & gPARAMS02.NoPagaFondoDepto & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function

                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & gPARAMS02.NoPagaFondoPuesto & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function


                            Dim mDiasTrabajadosCE, DiasIncapacidad, DiasAusencia As Double

                            mDiasTrabajadosCE = mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("SEPD").Total 'VIGENTES
                            DiasIncapacidad = mCONC("DVAC").Total + mCONC("DIASC").Total + mCONC("DPEND").Total 'INCAPACIDAD
                            DiasAusencia = mCONC("DAUS").Total  'AUSENCIAS
                            ' Days counted = DVIG + (DVAC + DIASC + DPEND) − DAUS. For example, 15
                            ' current days with one absence give 14. This overwrites the value
                            ' assigned just above.
                            mDiasTrabajadosCE = (mCONC("DVIG").Total + DiasIncapacidad) - DiasAusencia
                            mDiasTrabajadosCE += mCONC("DIASO").Total

                            ' Negative counts, such as more absences than days, are clamped to
                            ' zero, which makes the amount zero.
                            If mDiasTrabajadosCE <= 0 Then mDiasTrabajadosCE = 0

                            Dim mASIGSOTOP, mPERSOB4SMV, mPorcentajeBono, mBonoSO, mTotalPercepProm As Double

                            mPorcentajeBono = 0.13
                            ' The ceiling works out to minimum wage × 1.3 per counted day. A
                            ' minimum wage of 200 and 14 days give 7800 / 30 × 14 = 3640.
                            mBonoSO = (mSalMin * 10 * 30 * 0.13) / 30 * mDiasTrabajadosCE
                            ' Thirteen percent of the daily wage per counted day. A daily wage of
                            ' 3000 over 14 days gives 390 × 14 = 5460, which exceeds the 3640
                            ' ceiling and is cut to it.
                            mCE_Sueldo = (mTRABAJADOR.SueldoDiario * 0.13) * mDiasTrabajadosCE

                            If mCE_Sueldo > mBonoSO Then
                                mCE_Sueldo = mBonoSO
                            End If

                            ' Cap2 keeps the computed amount alongside Total.
                            mCONC("13").Cap2 = mCE_Sueldo
                            mCONC("13").Total = mCE_Sueldo

                        End If

                    End If

                    ' Compensation 13 is fully taxable on every path that reaches this line,
                    ' including a captured Cap1.
                    mCONC("13").Exento = 0
                    mCONC("13").Gravado = mCE_Sueldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is Cap1; otherwise it keeps its value on entry. That Total is added to
    ''' PGR1 and all of it is taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (mCONC("13A").Capturado) Then mCONC("13A").Total = mCONC("13A").Cap1

            mCONC("PGR1").Total += mCONC("13A").Total
            mCONC("13A").Exento = 0
            mCONC("13A").Gravado = mCONC("13A").Total - mCONC("13A").Exento
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept 14: a captured Cap1 becomes Total, the Total goes into PGR1, and
    ''' nothing is exempt.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (mCONC("14").Capturado) Then mCONC("14").Total = mCONC("14").Cap1

            mCONC("PGR1").Total += mCONC("14").Total
            mCONC("14").Exento = 0
            mCONC("14").Gravado = mCONC("14").Total - mCONC("14").Exento
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Each double shift in Cap1 is paid at twice the daily wage, and Cap2 is then added as a flat
    ''' amount. A daily wage of 300 with Cap1 of 2 and Cap2 of 100 gives 1200 + 100 = 1300. Unlike
    ''' concepts 12 and 14, this adds nothing to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Both branches produce Cap1 × 2 × wage, because a zero Cap1 yields zero in either.
            If (mCONC("15").Capturado) Then
                If mCONC("15").Cap1 <> 0 Then
                    mCONC("15").Total = mCONC("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCONC("15").Total = 0
                End If
            Else
                mCONC("15").Total = mCONC("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            mCONC("15").Total += mCONC("15").Cap2
            mCONC("15").Exento = 0
            mCONC("15").Gravado = mCONC("15").Total - mCONC("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, a nonzero Cap1 is read as a number of days at the daily wage and a zero Cap1
    ''' means Cap2 is a fixed amount. When not captured, Total keeps its value on entry.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (mCONC("16").Capturado) Then
                If mCONC("16").Cap1 <> 0 Then
                    mCONC("16").Total = mCONC("16").Cap1 * mTRAB.SueldoDiario
                Else
                    mCONC("16").Total = mCONC("16").Cap2
                End If
            End If
            ' The whole amount is exempt and nothing is added to PGR1.
            mCONC("16").Exento = mCONC("16").Total
            mCONC("16").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total becomes Cap1, and Cap2 is always added on top. The sum goes into PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (mCONC("16A").Capturado) Then mCONC("16A").Total = mCONC("16A").Cap1
            mCONC("16A").Total += mCONC("16A").Cap2
            mCONC("PGR1").Total += mCONC("16A").Total
            mCONC("16A").Exento = 0
            mCONC("16A").Gravado = mCONC("16A").Total - mCONC("16A").Exento
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as concept 16A: the captured Cap1 plus Cap2 becomes Total, it is added to PGR1, and
    ''' nothing is exempt.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (mCONC("16B").Capturado) Then mCONC("16B").Total = mCONC("16B").Cap1
            mCONC("16B").Total += mCONC("16B").Cap2
            mCONC("PGR1").Total += mCONC("16B").Total
            mCONC("16B").Exento = 0
            mCONC("16B").Gravado = mCONC("16B").Total - mCONC("16B").Exento
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as concept 16A for concept 17B: the captured Cap1 plus Cap2 becomes Total, it is added
    ''' to PGR1, and nothing is exempt.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (mCONC("17B").Capturado) Then mCONC("17B").Total = mCONC("17B").Cap1
            mCONC("17B").Total += mCONC("17B").Cap2
            mCONC("PGR1").Total += mCONC("17B").Total
            mCONC("17B").Exento = 0
            mCONC("17B").Gravado = mCONC("17B").Total - mCONC("17B").Exento
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computed whether or not the concept is captured: Cap1 days at double the daily wage plus
    ''' Cap2. Half of the Total is exempt, capped at five minimum wages when Cap1 is below 2 and at
    ''' ten minimum wages otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP_ As CLS_PERIODO = mPERIODO
            Dim mSalMin As Double = GetSalarioMinimo_(mTRAB, mP_)

            mCONC("17").Total = (mCONC("17").Cap1 * mTRAB.SueldoDiario * 2) + mCONC("17").Cap2
            ' PGR1 receives the full Total, exempt part included.
            mCONC("PGR1").Total += mCONC("17").Total
            mCONC("17").Exento = 0
            ' With a daily wage of 400 and a minimum wage of 200, Cap1 = 1 gives a Total of 800
            ' and half of 400, under the 1000 cap, so 400 is exempt. Cap1 = 3 gives 2400 and half
            ' of 1200, under the 2000 cap, so 1200 is exempt.
            If mCONC("17").Cap1 < 2 Then
                If mCONC("17").Total / 2 > mSalMin * 5 Then
                    mCONC("17").Exento = (mSalMin * 5)
                Else
                    mCONC("17").Exento = (mCONC("17").Total / 2)
                End If
            Else
                If mCONC("17").Total / 2 > mSalMin * 10 Then
                    mCONC("17").Exento = (mSalMin * 10)
                Else
                    mCONC("17").Exento = (mCONC("17").Total / 2)
                End If
            End If


            ' EX17 is assigned rather than accumulated, so repeating the call does not inflate it,
            ' although PGR1 does grow again.
            mCONC("EX17").Total = mCONC("17").Exento
            mCONC("17").Gravado = mCONC("17").Total - mCONC("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as concept 17, applied to concept 18: Total is Cap1 days at double wage plus
    ''' Cap2, and half of it is exempt up to five minimum wages below 2 days or ten minimum wages
    ''' from 2 days on.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP_ As CLS_PERIODO = mPERIODO
            Dim mSalMin As Double = GetSalarioMinimo_(mTRAB, mP_)

            mCONC("18").Total = (mCONC("18").Cap1 * mTRAB.SueldoDiario * 2) + mCONC("18").Cap2
            mCONC("PGR1").Total += mCONC("18").Total
            mCONC("18").Exento = 0
            If mCONC("18").Cap1 < 2 Then
                If mCONC("18").Total / 2 > mSalMin * 5 Then
                    mCONC("18").Exento = (mSalMin * 5)
                Else
                    mCONC("18").Exento = (mCONC("18").Total / 2)
                End If
            Else
                If mCONC("18").Total / 2 > mSalMin * 10 Then
                    mCONC("18").Exento = (mSalMin * 10)
                Else
                    mCONC("18").Exento = (mCONC("18").Total / 2)
                End If
            End If
            ' EX18 is overwritten, not added to.
            mCONC("EX18").Total = mCONC("18").Exento
            mCONC("18").Gravado = mCONC("18").Total - mCONC("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Nothing is computed when DVIG − DAUS is zero. Otherwise the first nonzero of Cap3, Cap2 and
    ''' Cap1 chooses the rule. Cap3 acts as the premium rate applied to Cap2 days. Cap2 alone uses
    ''' gPARAMS02.PrimaDominical as the rate. Cap1 alone uses the same rate after the exclusion
    ''' checks.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP_ As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mSalMin As Double
            Dim DiasPeriodo As Double = mCONC("DVIG").Total - mCONC("DAUS").Total

            If DiasPeriodo <> 0 Then
                If mCONC("19").Cap1 <> 0 Or mCONC("19").Cap2 <> 0 Or mCONC("19").Cap3 <> 0 Or mCONC("19").Capturado Then
                    If mCONC("19").Cap3 <> 0 Then
                        mCONC("19").Total = mCONC("19").Cap2 * mTRAB.SueldoDiario * mCONC("19").Cap3
                        mSalMin = GetSalarioMinimo_(mTRAB, mP_)
                        ' One minimum wage per Sunday is exempt, and only the excess goes to PGR1.
                        ' With Cap2 of 2, a daily wage of 1000 and a rate of 0.25, the Total is
                        ' 500. Against a minimum wage of 200 the cap is 400, so EX19 is 400 and
                        ' PGR1 grows by 100.
                        If mCONC("19").Total > (mSalMin * mCONC("19").Cap2) Then
                            mCONC("EX19").Total = (mSalMin * mCONC("19").Cap2)
                            mCONC("PGR1").Total += (mCONC("19").Total - (mSalMin * mCONC("19").Cap2))
                            mCONC("19").Exento = mSalMin * mCONC("19").Cap2
                            mCONC("19").Gravado = mCONC("19").Total - mCONC("19").Exento
                        Else
                            mCONC("EX19").Total = mCONC("19").Total
                            mCONC("19").Exento = mCONC("19").Total
                            mCONC("19").Gravado = mCONC("19").Total - mCONC("19").Exento
                        End If
                    ElseIf mCONC("19").Cap2 <> 0 Then
                        mCONC("19").Total = mCONC("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                        mSalMin = GetSalarioMinimo_(mTRAB, mP_)
                        If mCONC("19").Total > (mSalMin * mCONC("19").Cap2) Then
                            mCONC("EX19").Total = (mSalMin * mCONC("19").Cap2)
                            mCONC("PGR1").Total += (mCONC("19").Total - (mSalMin * mCONC("19").Cap2))
                            mCONC("19").Exento = mSalMin * mCONC("19").Cap2
                            mCONC("19").Gravado = mCONC("19").Total - mCONC("19").Exento
                        Else
                            mCONC("EX19").Total = mCONC("19").Total
                            mCONC("19").Exento = mCONC("19").Total
                            mCONC("19").Gravado = mCONC("19").Total - mCONC("19").Exento
                        End If
                    ElseIf mCONC("19").Cap1 <> 0 Then

                        ' InStr returns a position, so any nonzero result counts as True. Only the
                        ' worker's value is wrapped in commas; the parameter list is searched as
                        ' stored, so an entry matches only where the stored list itself places
                        ' commas around it.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRAB.TipoTrabajador.Trim & ",") Then Exit Function

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        ' A worker whose first or second rest day is "DOMINGO" gets no premium in
                        ' this branch.
                        If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then Exit Function

                        mCONC("19").Total = (mCONC("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical)

                        mSalMin = GetSalarioMinimo_(mTRAB, mP_)

                        If mCONC("19").Total > (mSalMin * mCONC("19").Cap1) Then
                            mCONC("EX19").Total = (mSalMin * mCONC("19").Cap1)
                            mCONC("PGR1").Total += (mCONC("19").Total - (mSalMin * mCONC("19").Cap1))
                            mCONC("19").Exento = mSalMin * mCONC("19").Cap1
                            mCONC("19").Gravado = mCONC("19").Total - mCONC("19").Exento
                        Else
                            mCONC("EX19").Total = mCONC("19").Total
                            mCONC("19").Exento = mCONC("19").Total
                            mCONC("19").Gravado = mCONC("19").Total - mCONC("19").Exento
                        End If
                    End If
                End If
            End If

            ' Every Exit Function above skips this line, so EXEN is then not increased by EX19.
            ' When DVIG − DAUS is zero, EXEN still receives whatever EX19 held on entry.
            mCONC("EXEN").Total += mCONC("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, a nonzero Cap1 means days at the daily wage and is copied to DVAC.Cap1, while
    ''' a zero Cap1 means Cap2 is a fixed amount. When not captured, a positive DVAC total is paid
    ''' at the daily wage and recorded in Cap1. In every case the result goes into PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim s As String

            If mCONC("20").Capturado Then
                If mCONC("20").Cap1 <> 0 Then
                    mCONC("20").Total = mCONC("20").Cap1 * mTRAB.SueldoDiario
                    mCONC("DVAC").Cap1 = mCONC("20").Cap1
                Else
                    mCONC("20").Total = mCONC("20").Cap2
                End If
            Else
                If mCONC("DVAC").Total > 0 Then
                    mCONC("20").Total = mTRAB.SueldoDiario * mCONC("DVAC").Total
                    mCONC("20").Cap1 = mCONC("DVAC").Total
                End If
            End If
            mCONC("PGR1").Total += mCONC("20").Total
            mCONC("20").Exento = 0
            mCONC("20").Gravado = mCONC("20").Total - mCONC("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays vacation in proportion to the days in the period: yearly vacation days / 365 × paid
    ''' days × daily wage. It also writes the same factor into concept 21 and marks it as captured,
    ''' so any later step that reads concept 21 sees that factor.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP_ As CLS_PERIODO = mPERIODO
            Dim DiasMes As Integer

            ' The month length comes from the period's start date.
            DiasMes = DateTime.DaysInMonth(Year(mP_.FechaInicial), Month(mP_.FechaInicial))

            Dim mBono As Integer = 0
            ' One extra day is paid only when all five conditions hold: a 31-day month, a category
            ' starting with "Q", a month-end period, a worker type starting with "C", and
            ' PagoConfianza turned on.
            If DiasMes = 31 And Mid(mP_.Categoria, 1, 1) = "Q" And mP_.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mBono = 1
            End If

            ' Completed years are counted and one is added, so a first-year employee is looked up
            ' with 1.
            Dim mANTIGUEDAD As Integer = (MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)

            Dim vFactorIntegracion() As DataRow
            ' Seniority is written into the filter as a quoted string, and quotes in the worker
            ' type are doubled.
            vFactorIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")

            Dim mDiasVacaciones As Integer = 0
            Dim mPorcentajePrima, mFactorVacaciones As Double

            mDiasVacaciones = 0
            mPorcentajePrima = 0
            mFactorVacaciones = 0

            ' If no row matches, the factor stays zero and so does Total. A DBNull in
            ' dias_vacaciones fails the conversion to Integer, and the resulting exception is
            ' caught and shown below.
            If vFactorIntegracion.Length > 0 Then
                mDiasVacaciones = vFactorIntegracion(0).Item("dias_vacaciones")
                mPorcentajePrima = vFactorIntegracion(0).Item("porcentaje_prima")

                mFactorVacaciones = mDiasVacaciones / 365

            End If

            mCONCEPTOS("21").Cap1 = mFactorVacaciones
            mCONCEPTOS("21").Capturado = True

            mCONCEPTOS("20A").Cap1 = mFactorVacaciones
            ' With 12 vacation days, 15 DNOM days, no DPEND days, the extra day and a daily wage
            ' of 300, the result is 12 / 365 × 16 × 300 ≈ 157.81.
            mCONCEPTOS("20A").Total = mFactorVacaciones * (mCONC("DNOM").Total + mCONC("DPEND").Total + mBono) * mTRAB.SueldoDiario
            mCONCEPTOS("20A").Exento = 0
            mCONCEPTOS("20A").Gravado = mCONCEPTOS("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
End Class
