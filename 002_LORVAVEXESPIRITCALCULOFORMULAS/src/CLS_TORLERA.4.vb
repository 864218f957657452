' Computes payroll perception concepts for one worker and period. Each function reads captured
' inputs (Capturado, Cap1 to Cap3) from the concept collection and writes Total, Exento and
' Gravado back into the same collection. Several functions add a taxable part to the shared
' accumulator concepts PGR1 or PGR2 with +=, so those accumulators must be prepared before these
' calls and each function must run once per calculation. Exemption limits come from gPARAMS02 as a
' daily UMA or minimum wage times a number of days; aguinaldo also subtracts what mANUALES already
' holds for the year. The punctuality and attendance premiums read day-count concepts and the
' gdtFALTAS absence table, so those must be filled first, and any exception is shown in a message
' box with the concept left as far as it got.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows.Forms

Imports System.Math

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO
    ''
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mPER = mPERIODO
                ' Total is cleared before the captured check, so an uncaptured 29B always pays 0
                ' rather than keeping an earlier value; a captured Cap1 is taken as an amount.
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1
                ' Exento is fixed at 0 below, so the whole amount is taxable and all of it is
                ' added to PGR1.
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                ' The first non-zero capture wins: Cap1 0, Cap2 500 and Cap3 800 give 500. There
                ' is no Capturado check and no reset, so when all three are zero Total keeps
                ' whatever value it already had.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                ' The full Total goes into PGR1 because the exempt part is always 0.
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            ' When captured, Cap1 is a number of days priced at the daily salary and Cap2 is a
            ' direct amount; when not captured, Cap1 is still read as days. Example: Cap1 15 and
            ' SueldoDiario 400 give 6000.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            '---------- CALCULA EXENTO EN BASE A LA UMA STA. ------------
            Dim mMONTO_EXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' CALCULA LO QUE HA GOZADO DE EXENCION AUN DE ESTE CONCEPTO (AGUINALDO) EN EL PERIODO ACTUAL
            mMONTO_EXENTO -= mANUALES("EX30").AcumuladoAnual
            ' The limit is 30 daily UMA, or 30 days of minimum wage when Exento_UMA is false, less
            ' the EX30 already accumulated this year, floored at zero. With UMA 100 and 1000
            ' accumulated, 2000 remains; with 3500 accumulated, 0 remains and everything is
            ' taxable.
            mMONTO_EXENTO = IIf(mMONTO_EXENTO < 0, 0, mMONTO_EXENTO)

            ' Over the limit, only the remaining limit is exempt and the excess is added to PGR2.
            ' Total 6000 against 2000 gives EX30 2000, PGR2 +4000 and Gravado 4000.
            If mCONCEPTOS.Item("30").Total > mMONTO_EXENTO Then
                mCONCEPTOS.Item("EX30").Total = mMONTO_EXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mMONTO_EXENTO
                mCONCEPTOS.Item("30").Gravado = (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento)
            Else
                ' Within the limit the whole amount is exempt, so PGR2 receives an addition of
                ' zero and Gravado is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                Dim mTRA = mTRABAJADOR
                Dim mPER = mPERIODO
                ' LIMITE DE EXENCION: UMA O SALARIO MINIMO POR 30 DIAS
                Dim mSALARIO_BASE As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mMONTO_EXENTO As Double = mSALARIO_BASE * 30 - mANUALES("EX30").AcumuladoAnual
                mMONTO_EXENTO = IIf(mMONTO_EXENTO < 0, 0, mMONTO_EXENTO)
                ' Days in the month of the period start, so January gives 31. This value is used
                ' only by the extra-day rule below.
                Dim mDAYS_IN_PERIODO = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                ' The 30-day limit is reduced by the EX30 already accumulated this year, floored at
                ' zero. It never touches PGR2. Captured Cap1 is an amount
                ' here, while p_30_AGUINALDO_ treats Cap1 as days.
                If .Item("30").Capturado Then
                    ' A captured Cap1 is taken directly as the aguinaldo amount, with no salary
                    ' multiplication.
                    .Item("30").Total = .Item("30").Cap1
                    ' The comparison is strict, but equal values give the same result through the
                    ' else branch: the exempt part equals the total and Gravado is 0.
                    If mMONTO_EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mMONTO_EXENTO
                        .Item("30").Gravado = .Item("30").Total - mMONTO_EXENTO
                    End If
                    ' EX30 is assigned rather than added to, so it holds only this call's exempt
                    ' amount.
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    ' DIAS DEL PERIODO QUINCENAL
                    Dim xA1_ADIC As Integer = 0
                    'Si es confianza agregar un dia mas
                    If mDAYS_IN_PERIODO = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And
                        mPER.IsMesFin() And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And
                        gPARAMS02.PagoConfianza Then
                        ' The extra day needs all five conditions: the start month has 31 days,
                        ' the period category starts with Q, IsMesFin is true, the worker type
                        ' starts with C, and PagoConfianza is on. And evaluates every operand, so
                        ' the worker type is read even when an earlier test fails.
                        xA1_ADIC = 1
                    End If


                    ' ANTIGUEDAD DEL TRABAJADOR EN EL ACTUAL
                    Dim xTOTAL_ANIOS As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' RECUPERA LOS DIAS DE AGUINALDO DESDE LA TABLA DE PERIODOS DE PAGO.
                    Dim xROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xTOTAL_ANIOS & "'")
                    ' xTOTAL_ANIOS counts completed years of service, plus one. Joining in
                    ' December 2020 with a period ending January 2021 gives 1.
                    ' When no row matches, xCANT stays 0, so
                    ' Total is 0 and fully exempt. Only the first matching row is used.
                    Dim xDIAS_AGUINALDO As Integer
                    Dim xCANT As Double
                    If xROWS.Length > 0 Then
                        ' Only the first matching row is read, and its dias_aguinaldo value is
                        ' converted implicitly to Integer because Option Strict is off.
                        xDIAS_AGUINALDO = xROWS(0)("dias_aguinaldo")


                        xCANT = xDIAS_AGUINALDO / 365  ' EJ. 15/365 = 0.0410958904 DIAS TRABAJADOS EN EL PERIODO (ESO ES EL CAP1 "15")

                    End If

                    ' Cap1 is overwritten with the yearly fraction, so after this call it holds a
                    ' ratio such as 0.0411 rather than a day count.
                    .Item("30").Cap1 = xCANT
                    ' Pays the fraction for each nomina and pending day plus the extra day. With
                    ' 15 aguinaldo days, DNOM 15, DPEND 0, no extra day and SueldoDiario 400:
                    ' 15/365 × 15 × 400 ≈ 246.58.
                    .Item("30").Total = xCANT * (.Item("DNOM").Total + .Item("DPEND").Total + xA1_ADIC) * mTRA.SueldoDiario
                    ' Splits the total against the remaining annual limit in the same way as the
                    ' captured branch, again without touching PGR2.
                    If mMONTO_EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mMONTO_EXENTO
                        .Item("30").Gravado = .Item("30").Total - mMONTO_EXENTO
                    End If

                    ' EX30 again mirrors this period's exempt part.
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function
    ''---------------------------------------------------------------------------
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mTRA = mTRABAJADOR
        Dim mPER = mPERIODO
        With mCONCEPTOS
            Try
                ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is used, and 0 if none
                ' is non-zero; when not captured, Total keeps the value it already had.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' The PTU limit is 15 days of UMA or minimum wage and, unlike aguinaldo, is not
                ' reduced by any annual accumulation. With UMA 100 the limit is 1500.
                Dim mMONTO_EXENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Only the excess over the limit is taxable and added to PGR2. Total 4000 against
                ' 1500 gives EX31 1500, PGR2 +2500 and Gravado 2500.
                If .Item("31").Total > mMONTO_EXENTO Then
                    .Item("EX31").Total = mMONTO_EXENTO
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mMONTO_EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' Within the limit everything is exempt, EX31 equals Total, and PGR2 gains
                    ' zero.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
            End Try
        End With
    End Function
    '--''---------------------------------------------------------------------------
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Total is not reset, so an uncaptured 31A keeps its prior Total. Whatever Total
                ' holds is fully taxable and added to PGR1.
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Cap1 takes priority over Cap2, and a capture with both at zero pays 0. An
                ' uncaptured 32B keeps its prior Total.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' This gratification accumulates into PGR2 rather than PGR1, with no exempt part.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the punctuality premium (concept 40) from either a captured amount or the
    ''' gPARAMS02 premium settings prorated over paid days. The computed premium is capped at UMA or
    ''' minimum wage times paid days. Any of the disqualifying absences zeroes it, and it does not
    ''' update PGR1.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mPER = mPERIODO
            Dim xSQL As String
            Dim xROWS() As DataRow
            Dim mFALTIS As Double
            '
            Dim mPERM As Double = mCONCEPTOS("02G").Cap1 ' GOCE SALARIO (CANTIDAD DE DIAS DE PERMISO CON GOCE DE SUELDO)
            Dim mCAST As Double = mCONCEPTOS("02G").Cap2 ' GOCE SALARIO CON DESCUENTO REDUCCION VACACIONES
            Dim mNOGS As Double = mCONCEPTOS("02G").Cap3 ' FALTA DE PUNTUALIDAD MAYOR A 5, LO TOMA COMO INASISTENCIA
            Dim mVACS As Double = mCONCEPTOS("DVAC").Total
            Dim mINCH As Double = mCONCEPTOS("02T").Cap1 ' INCAPACIDAD CON CHECK "SI"
            Dim mINCA As Double = mCONCEPTOS("DINCAP").Total ' INCAPACIDAD SIN CHECK "SI"
            ' VARIABLES AGREGADAS PARA VALIDAR
            Dim gdFALTAS As Double = 0

            xSQL = "(cve146='" & mTRAB.Clave.Trim & "') and " &
                    "(fha194>='" & Format(mPER.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                    "(tipo='F' or tipo='I' or tipo='S')"
            xROWS = gdtFALTAS.Select(xSQL)
            mFALTIS = xROWS.Length
            '
            Dim mUMA_ADICANT As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mUMAIZQ As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Incapacity days and the DIASM and DIAST counts are subtracted from paid days below.
            gdFALTAS = mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total

            ' CANTIDAD DE DIAS QUE LE PAGAN
            Dim mREALDAYS_PAY As Double = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total - gdFALTAS
            ' Paid days are floored at zero. Example: DNOM 15, DVAC 0, SEPD 0, DINCAP 2, DIASM 1
            ' and DIAST 0 give 12 days; with UMA 100 the cap is 1200.
            mREALDAYS_PAY = IIf(mREALDAYS_PAY < 0, 0, mREALDAYS_PAY)

            ' LIMITE DE PREMIO DE PUNTUALIDAD
            Dim xLIMITparaPuntu = mUMA_ADICANT * mREALDAYS_PAY

            ' The proration base is 7 days for period categories starting with S and 15 for every
            ' other category.
            Dim mDIASxSEMA As Double = IIf(Mid(mPER.Categoria, 1, 1) = "S", 7, 15)
            '-- aplicar campos de nasaparams05 con premios de asistencia y puntualidad
            With mCONCEPTOS.Item("40")
                ' A captured premium uses the first non-zero Cap, or 0, and skips the cap below.
                ' The absence rules still apply to it.
                If .Capturado Then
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
                    ' A worker whose Clave appears between commas in Trab_p_punt leaves the
                    ' function at once, so Total, Exento and Gravado keep their earlier values and
                    ' no absence check runs.
                    If InStr(gPARAMS02.Trab_p_punt, "," & mTRAB.Clave.Trim & ",") <> 0 Then Exit Function
                    ' For category S, exactly one of the two settings must be non-zero. Sc is a
                    ' per-period amount prorated by paid days: 300 / 7 × 6 ≈ 257.14. Sp is a
                    ' fraction of daily salary per paid day: 0.1 × 400 × 12 = 480. If both or
                    ' neither are set, Total is unchanged.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If gPARAMS02.PremioPuntualidadSc > 0 And gPARAMS02.PremioPuntualidadSp = 0 Then .Total = (gPARAMS02.PremioPuntualidadSc / mDIASxSEMA) * mREALDAYS_PAY
                        If gPARAMS02.PremioPuntualidadSc = 0 And gPARAMS02.PremioPuntualidadSp > 0 Then .Total = mTRAB.SueldoDiario * gPARAMS02.PremioPuntualidadSp * mREALDAYS_PAY
                    End If

                    ' Category C follows the same either-or rule with the Cc and Cp settings;
                    ' other categories get no computed premium.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCc > 0 And gPARAMS02.PremioPuntualidadCp = 0 Then .Total = (gPARAMS02.PremioPuntualidadCc / mDIASxSEMA) * mREALDAYS_PAY
                        If gPARAMS02.PremioPuntualidadCc = 0 And gPARAMS02.PremioPuntualidadCp > 0 Then .Total = mTRAB.SueldoDiario * gPARAMS02.PremioPuntualidadCp * mREALDAYS_PAY
                    End If

                    ' limite de pago de premio de puntualidad
                    If .Total >= xLIMITparaPuntu Then .Total = xLIMITparaPuntu
                End If
                'VALIDACIONES PREMIO DE PUNTUALIDAD
                ' EN BASE A FALTAS, VACACIONES, INCAPACIDADES Y PERMISOS QUE LO ELIMINAN.
                If mFALTIS > 0 Or mVACS > 0 Or mINCA > 0 Or mINCH > 0 Or mPERM > 0 Or mCAST > 0 Or mNOGS > 5 Then .Total = 0
                ' The zeroing above clears even captured amounts. It applies when there is any
                ' absence row, vacation days, incapacity from DINCAP.Total or 02T, permission
                ' days, or more than 5 in 02G Cap3. The exempt part is always 0.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the captured punctuality concept 40B and adds it, fully taxable, to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim mTRA = mTRABAJADOR

                ' Only a captured Cap1 sets the amount; otherwise the prior Total is kept and
                ' still added to PGR1.
                If .Item("40B").Capturado Then .Item("40B").Total = .Item("40B").Cap1
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Follows the same flow as p_40_PremioPuntualidad, but uses the Trab_p_asis list and the
        ' PremioAsistencia settings, and has a narrower set of disqualifying conditions.
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mPER = mPERIODO
            Dim xSQL As String
            Dim xROWS() As DataRow
            Dim mFALTIS As Double
            'Variables agregadas para validar
            Dim mPERM As Double = mCONCEPTOS("02G").Cap1 ' GOCE SALARIO (CANTIDAD DE DIAS DE PERMISO CON GOCE DE SUELDO)
            Dim mCAST As Double = mCONCEPTOS("02G").Cap2 ' GOCE SALARIO CON DESCUENTO REDUCCION VACACIONES
            Dim mNOGS As Double = mCONCEPTOS("02G").Cap3 ' FALTA DE PUNTUALIDAD MAYOR A 5, LO TOMA COMO INASISTENCIA
            Dim mVACS As Double = mCONCEPTOS("DVAC").Total
            Dim mINCH As Double = mCONCEPTOS("02T").Cap1 ' INCAPACIDAD CON CHECK "SI"
            ' Incapacity here is read from DINCAP.Cap1, while the punctuality premium reads
            ' DINCAP.Total.
            Dim mINCA As Double = mCONCEPTOS("DINCAP").Cap1 ' INCAPACIDAD SIN CHECK "SI"

            Dim gdFALTAS As Double = 0

            xSQL = "(cve146='" & mTRAB.Clave.Trim & "') and " &
                    "(fha194>='" & Format(mPER.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                    "(tipo='F' or tipo='I' or tipo='S')"

            xROWS = gdtFALTAS.Select(xSQL)
            mFALTIS = xROWS.Length
            '
            Dim mUMA_ADICANT As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mUMAIZQ As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' CANTIDAD DE DIAS QUE LE PAGAN
            gdFALTAS = mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total
            ' Paid days are nomina, vacation and SEPD days minus incapacity, DIASM and DIAST days.
            ' For example, 15 + 0 + 0 − 3 = 12.
            Dim mREALDAYS_PAY As Double = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total - gdFALTAS
            mREALDAYS_PAY = IIf(mREALDAYS_PAY < 0, 0, mREALDAYS_PAY)

            ' LIMITE DE PREMIO DE ASISTENCIA
            Dim xLIMITparaAsi = mUMA_ADICANT * mREALDAYS_PAY

            ' Weekly categories (S) prorate over 7 days; every other category prorates over 15.
            Dim mDIASxSEMA As Double = IIf(Mid(mPER.Categoria, 1, 1) = "S", 7, 15)
            '-- aplicar campos de nasaparams05 con premios de asistencia y puntualidad
            With mCONCEPTOS.Item("41")
                If .Capturado Then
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
                    ' A worker listed between commas in Trab_p_asis exits with concept 41 left
                    ' exactly as it was.
                    If InStr(gPARAMS02.Trab_p_asis, "," & mTRAB.Clave.Trim & ",") <> 0 Then Exit Function
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Sc 300 over a 15-day period with 12 paid days gives 240. If Sp is also
                        ' set, neither formula runs.
                        If gPARAMS02.PremioAsistenciaSc > 0 And gPARAMS02.PremioAsistenciaSp = 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaSc / mDIASxSEMA) * mREALDAYS_PAY
                        End If
                        If gPARAMS02.PremioAsistenciaSc = 0 And gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mTRAB.SueldoDiario * gPARAMS02.PremioAsistenciaSp * mREALDAYS_PAY
                        End If
                    End If

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCc > 0 And gPARAMS02.PremioAsistenciaCp = 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaCc / mDIASxSEMA) * mREALDAYS_PAY
                        End If
                        If gPARAMS02.PremioAsistenciaCc = 0 And gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mTRAB.SueldoDiario * gPARAMS02.PremioAsistenciaCp * mREALDAYS_PAY
                        End If
                    End If

                    ' limite de pago de premio de asistencia 
                    If .Total >= xLIMITparaAsi Then .Total = xLIMITparaAsi
                End If
                'VALIDACIONES PREMIO DE ASISTENCIA
                ' EN BASE A FALTAS, VACACIONES E INCAPACIDADES QUE LO ELIMINAN.
                If mFALTIS > 0 Or mVACS > 0 Or mINCA > 0 Then .Total = 0
                ' Only absence rows, vacation days or DINCAP.Cap1 zero this premium; permissions
                ' from 02G and 02T do not. The whole amount is taxable, and PGR1 is not updated.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''---------------------------------------------------------------------------
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim mTRA = mTRABAJADOR
                Dim mPER = mPERIODO
                ' Cap2 takes priority over Cap1 here, the reverse of the other concepts. A capture
                ' with Cap2 at 0 uses Cap1 even when it is also 0.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' The amount is fully taxable and is added to PGR1.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim mTRA = mTRABAJADOR
                ' A captured Cap1 is the amount; otherwise the prior Total stands, and either way
                ' it is added to PGR1 with no exempt part.
                If .Item("41B").Capturado Then .Item("41B").Total = .Item("41B").Cap1
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

End Class
