' Computes one worker's payroll concept amounts for this class. Each function reads and writes
' entries of a shared concept collection, keyed by code strings, and sets Total, Exento and
' Gravado. Some functions also add into accumulator concepts such as PGR1, PSGR and EX44. A
' captured entry (Capturado with Cap1..Cap3) generally replaces the computed amount. Call order
' matters: 44Z consumes and zeroes 44, 44A and 28; 42 may reduce 13; 41C overwrites 40B; 43 and
' 43A read 71. Each function catches its own exceptions and shows a message box, so a missing key
' stops that function partway and keeps the writes it already made.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MINETRA.NOMINA2018.FORMULAS
Imports MINETRA.PROCNASA
Imports MINETRA.PROCNASA.MOD_TABLAS
Partial Public Class CLS_CRYSTAL_LANRANIA_512 : Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' When captured, Cap2 wins if it is nonzero, otherwise Cap1 is used (Cap1=500, Cap2=0 gives
    ''' 500; Cap2=300 gives 300). When not captured, Total keeps whatever value it already had. That
    ''' total is mirrored into 53E, added to PGR1 and treated as fully taxable. Because PGR1 is
    ''' incremented, running this twice on the same collection counts the amount twice.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            If mCONs("41A").Capturado() Then
                If Not mCONs("41A").Cap2 = 0 Then
                    mCONs("41A").Total = mCONs("41A").Cap2
                Else
                    mCONs("41A").Total = mCONs("41A").Cap1
                End If
            End If

            mCONs("53E").Total = mCONs("41A").Total
            mCONs("PGR1").Total += mCONs("41A").Total

            mCONs("41A").Exento = 0
            mCONs("41A").Gravado = mCONs("41A").Total - mCONs("41A").Exento

        Catch EX As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 always wins. Otherwise only workers with company "005" and branch "005" get
    ''' a value, and that value is 40B's captured Cap1, not 40B's Total. All other workers keep
    ''' their existing 41B Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If mCONs("41B").Capturado() Then
                mCONs("41B").Total = mCONs("41B").Cap1
            Else
                If mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim = "005" Then
                    mCONs("41B").Total = mCONs("40B").Cap1
                End If
            End If

            mCONs("PGR1").Total += mCONs("41B").Total
            mCONs("41B").Exento = 0
            mCONs("41B").Gravado = mCONs("41B").Total - mCONs("41B").Exento

        Catch EX As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' In the captured case, Cap1 is a day count multiplied by the daily salary (Cap1=2,
    ''' SueldoDiario=400 gives 800). 40B is set to the same amount, fully taxable. This replaces any
    ''' 40B Total set earlier, so anything that reads 40B.Total must run after this function.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim DIAS_CERO As Double
            If mCONs("41C").Capturado Then
                mCONs("41C").Total = mCONs("41C").Cap1 * mTRAB.SueldoDiario
                mCONs("40B").Total = mCONs("41C").Total
                mCONs("40B").Exento = 0
                mCONs("40B").Gravado = mCONs("40B").Total - mCONs("40B").Exento

            Else
                'EN CC SI A LOS TRABAJADORES DE ESTRUCTURA SN AY SP COMPLETAS EN TODA EL PERIODO NOMINAL , DEBE SER APLICADO EL CONCEPTO Y DEDUCIDO EL CONCEPTO 40B-FALTAS
                If mTRAB.ClaveCompania.Trim = "002" And mTRAB.CategoriaFactor = "S" And (mTRAB.TipoTrabajador.Trim = "SNA" Or mTRAB.TipoTrabajador.Trim = "SPA") And (mTRAB.ClaveDepartamento.Trim = "304" Or mTRAB.ClaveDepartamento.Trim = "1022") Then
                    ' The qualifying worker starts with one day's salary and loses all of it when
                    ' DAUS differs from DIASO or when DIASR is nonzero.
                    mCONs("41C").Total = mTRAB.SueldoDiario
                    ' Example: DAUS=3 and DIASO=3 give 0, so the salary stays if DIASR is 0.
                    ' DAUS=2 and DIASO=0 give 2, so 41C becomes 0.
                    DIAS_CERO = mCONs("DAUS").Total - mCONs("DIASO").Total
                    If DIAS_CERO <> 0 Or Not mCONs("DIASR").Total = 0 Then
                        mCONs("41C").Total = 0
                    End If
                    mCONs("40B").Total = mCONs("41C").Total
                    mCONs("40B").Exento = 0
                    mCONs("40B").Gravado = mCONs("40B").Total - mCONs("40B").Exento

                End If
            End If

            ' For workers who are neither captured nor in the qualifying group, the prior 41C
            ' Total flows into PGR1 unchanged.
            mCONs("PGR1").Total += mCONs("41C").Total

            mCONs("41C").Exento = 0
            mCONs("41C").Gravado = mCONs("41C").Total - mCONs("41C").Exento

        Catch EX As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 when captured, otherwise keeps the existing Total, then adds it to PGR1 as fully
    ''' taxable. 41E below follows the same pattern.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCONs("41D").Capturado() Then
                mCONs("41D").Total = mCONs("41D").Cap1
            End If

            mCONs("PGR1").Total += mCONs("41D").Total
            mCONs("41D").Exento = 0
            mCONs("41D").Gravado = mCONs("41D").Total - mCONs("41D").Exento


        Catch EX As Exception

            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & EX.Message)

        End Try
    End Function

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONs("41E").Capturado() Then
                mCONs("41E").Total = mCONs("41E").Cap1
            End If
            mCONs("PGR1").Total += mCONs("41E").Total
            mCONs("41E").Exento = 0
            mCONs("41E").Gravado = mCONs("41E").Total - mCONs("41E").Exento

        Catch EX As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' MOD_CALCULO "F" drops vacation days and, unless the concept is flagged IsFiniquito, forces
    ''' the amount to zero and clears the capture. The result is written to 42 and EX42, and its
    ''' taxable part to PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        Try

            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' The base and the exemption base are chosen independently: AplicaUma="SI" selects the
            ' UMA daily value for the cap, and Exento_UMA selects it for the exemption; otherwise
            ' the minimum-wage figure is used.
            Dim SALARIO_MIN As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim EXENCION As Double = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim dREGs() As DataRow
            Dim bENCONTRADO As Boolean

            Dim Fecha_ As Date
            Dim DIAS_INABILITACION, FONDO, EXENTO, DIAS_PERIODO, DIAS As Double
            Dim DIAS_VAC As Double

            Dim DIAS_LABORADOS_CALCULO, PORCENTAJE_AHORRO, TOPE, DIAS_CERO, DIAS_PAGO_BASE08, DIAS_PAGO_BASE011 As Double

            TOPE = 0
            DIAS_CERO = 0

            ' 30*10*0.13 equals 39, so both limits start at 39 times their daily base for a 30-day
            ' month. A base of 100 gives 3900.
            FONDO = SALARIO_MIN * 30 * 10 * 0.13
            EXENTO = EXENCION * 30 * 10 * 0.13

            DIAS_VAC = mCONs("DVAC").Total
            If MOD_CALCULO = "F" Then DIAS_VAC = 0


            '======================================================================================
            '======================================================================================
            FONDO = (FONDO / 30) * (mCONs("DNOM").Total + DIAS_VAC + mCONs("SEPD").Total + mCONs("DPEND").Total + mCONs("DIASO").Total)

            ' The exemption room is the monthly amount minus what EX42 already accumulated this
            ' month, floored at zero. For example, 3900 - 1000 gives 2900, and 3900 - 5000 gives
            ' 0.
            EXENTO = EXENTO - mANU("EX42").AcumuladoMensual
            EXENTO = IIf(EXENTO <= 0, 0, EXENTO)

            '=========================================================================================================================

            DIAS = mPER.Dias

            ' A captured amount is not limited by FONDO. Its exempt part is limited by EXENTO.
            If (mCONs("42").Capturado()) Then
                ' Only Cap1 is read here. A zero Cap1 yields a zero total even if Cap2 or Cap3
                ' hold values.
                If Not mCONs("42").Cap1 = 0 Then
                    mCONs("42").Total = mCONs("42").Cap1
                    DIAS_INABILITACION = mCONs("42").Total
                Else
                    DIAS_INABILITACION = 0
                    mCONs("42").Total = DIAS_INABILITACION
                End If

                If MOD_CALCULO = "F" And mCONs("42").IsFiniquito = False Then
                    DIAS_INABILITACION = 0
                    mCONs("42").Cap1 = DIAS_INABILITACION
                    mCONs("42").Cap2 = DIAS_INABILITACION
                    mCONs("42").Cap3 = DIAS_INABILITACION
                    mCONs("42").Total = DIAS_INABILITACION
                    mCONs("42").Capturado() = False
                End If
                mCONs("42").Exento = IIf(DIAS_INABILITACION > EXENTO, EXENTO, DIAS_INABILITACION)
            Else
                ' InStr returns a position, and any nonzero position counts as True. The lists
                ' must therefore include leading and trailing commas for their first and last
                ' entries to match. Jumping to salida skips every later write, so 42, EX42, PSGR
                ' and 13 keep their prior values.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") Then GoTo salida
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRAB.ClavePuesto.Trim & ",") Then GoTo salida

                DIAS_LABORADOS_CALCULO = mCONs("DVIG").Total + DIAS_VAC + mCONs("SEPD").Total + mCONs("DPEND").Total

                ' Days used for the contribution are DVIG plus vacation, DIASC, DPEND and SEPD,
                ' minus the excess of DAUS over DIASO, floored at zero. For example, DVIG=15 with
                ' DAUS=2 and DIASO=0 gives 13.
                DIAS_PAGO_BASE08 = DIAS_VAC + mCONs("DIASC").Total + mCONs("DPEND").Total + mCONs("SEPD").Total
                DIAS_CERO = mCONs("DAUS").Total - mCONs("DIASO").Total

                DIAS_LABORADOS_CALCULO = mCONs("DVIG").Total + DIAS_PAGO_BASE08 - DIAS_CERO
                If DIAS_LABORADOS_CALCULO <= 0 Then DIAS_LABORADOS_CALCULO = 0

                ' Only the first character of the trimmed worker type is tested, so every type
                ' starting with "S" uses the Sp rate.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PORCENTAJE_AHORRO = gPARAMS02.FondoAhorroSp
                Else
                    PORCENTAJE_AHORRO = gPARAMS02.FondoAhorroCp
                End If

                ' Cap1 records the day count, not the amount. At a daily salary of 400 and a rate
                ' of 0.05, 13 days give 260.
                DIAS_INABILITACION = mTRAB.SueldoDiario * DIAS_LABORADOS_CALCULO * PORCENTAJE_AHORRO
                mCONs("42").Cap1 = DIAS_LABORADOS_CALCULO
                mCONs("42").Total = DIAS_INABILITACION

                If MOD_CALCULO = "F" And mCONs("42").IsFiniquito = False Then
                    DIAS_INABILITACION = 0
                    mCONs("42").Cap1 = DIAS_INABILITACION
                    mCONs("42").Cap2 = DIAS_INABILITACION
                    mCONs("42").Cap3 = DIAS_INABILITACION
                    mCONs("42").Total = DIAS_INABILITACION
                    mCONs("42").Capturado() = False
                End If

                ' The computed amount is capped at the prorated FONDO. The exempt part is then the
                ' smaller of that amount and the remaining EXENTO. For example, 2500 against FONDO
                ' 1950 becomes 1950, and with EXENTO 2900 all 1950 is exempt.
                If DIAS_INABILITACION > FONDO Then
                    DIAS_INABILITACION = FONDO
                End If

                If DIAS_INABILITACION > EXENTO Then
                    mCONs("42").Exento = EXENTO
                Else
                    mCONs("42").Exento = DIAS_INABILITACION
                End If

            End If

            ' This reapplies the possibly capped amount, because the Total written earlier was set
            ' before the FONDO cap.
            mCONs("42").Total = DIAS_INABILITACION
            mCONs("EX42").Total = mCONs("42").Exento
            ' PSGR receives the taxable part, except in payroll type 6, whose reset clears the
            ' concept.
            '/*===========================================================================================
            If mPER.TipoNomina = 6 Then
                mCONs("42").Total = 0
                mCONs("EX42").Total = 0
                mCONs("42").Exento = 0
                mCONs("42").Gravado = 0
            Else
                ' Only the portion above the exempt part is added to PSGR. With Total 1950 and
                ' exempt 1500, PSGR grows by 450.
                mCONs("PSGR").Total += mCONs("42").Total - mCONs("EX42").Total
            End If
            '*/===========================================================================================
            If mTRAB.ClaveCompania.Trim = "001" Then

                ' Apostrophes are doubled so the worker key stays a valid DataTable.Select string
                ' literal. Only the first matching row is read, and a DBNull COMP_EJECUTIVA counts
                ' as False.
                dREGs = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRAB.Clave.Trim.Replace("'", "''") & "'")
                bENCONTRADO = False
                If dREGs.Length > 0 Then
                    bENCONTRADO = IIf(Not IsDBNull(dREGs(0)!COMP_EJECUTIVA), dREGs(0)!COMP_EJECUTIVA, False)
                End If
                If bENCONTRADO Then
                    ' For flagged workers, the contribution is taken out of a positive 13 Total,
                    ' which must already be computed. 13 becomes fully taxable and can end up
                    ' negative if 42 exceeds it.
                    If mCONs("13").Total > 0 Then
                        mCONs("13").Total -= mCONs("42").Total
                        mCONs("13").Exento = 0
                        mCONs("13").Gravado = mCONs("13").Total - mCONs("13").Exento
                    End If
                End If
            End If
' Target for the department and position exclusions; nothing after the Select lookup runs for
' excluded workers.
salida:


        Catch EX As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero of Cap1, Cap2 and Cap3 is used, or 0 if all are zero. When
    ''' not captured, the existing Total is kept. Exento and Gravado are both zeroed, and nothing is
    ''' added to an accumulator.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCON As CLS_CONCEPTO = mCONCEPTOS("42A")
            If mCON.Capturado Then
                If Not mCON.Cap1 = 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf Not mCON.Cap2 = 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf Not mCON.Cap3 = 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            End If
            mCON.Exento = 0
            mCON.Gravado = 0

        Catch EX As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & EX.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Shares key "43" with p_43_LiquidacionFondoAhorroTrabajador, so whichever runs later decides
    ''' 43's Total. This function also adds that Total to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCONs("43").Capturado() Then
                mCONs("43").Total = mCONs("43").Cap1
            End If
            mCONs("PGR1").Total += mCONs("43").Total
            mCONs("43").Exento = 0
            mCONs("43").Gravado = mCONs("43").Total - mCONs("43").Exento

        Catch EX As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero Cap is used and Exento, Gravado and EX44 are left
    ''' untouched. Otherwise, if a balance exists for "54", its Saldo becomes a fully exempt Total
    ''' that is added to EX44. With no balance, Total is left as it was.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCON As CLS_CONCEPTO = mCONCEPTOS("44")
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            '_____________________________________________________________________________________________________________________________________________

            If mCON.Capturado Then
                If Not mCON.Cap1 = 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf Not mCON.Cap2 = 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf Not mCON.Cap3 = 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else
                If Not mSALDOS("54") Is Nothing Then
                    mCON.Total = mSALDOS("54").Saldo
                    mCON.Exento = mCON.Total
                    mCON.Gravado = 0

                    mCONCEPTOS("EX44").Total += mCON.Total
                End If
            End If


        Catch EX As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as 44, but the balance comes from "54A". Both functions add into the same EX44,
    ''' so EX44 holds their combined exempt total.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCON As CLS_CONCEPTO = mCONCEPTOS("44A")
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            '_____________________________________________________________________________________________________________________________________________

            If mCON.Capturado Then
                If Not mCON.Cap1 = 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf Not mCON.Cap2 = 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf Not mCON.Cap3 = 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else
                If Not mSALDOS("54A") Is Nothing Then
                    mCON.Total = mSALDOS("54A").Saldo
                    mCON.Exento = mCON.Total
                    mCON.Gravado = 0

                    mCONCEPTOS("EX44").Total += mCON.Total
                End If
            End If


        Catch EX As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, the amount is 54's annual accumulation minus half of 71's current Total.
    ''' For example, 6000 - 800/2 gives 5600. Exento and Gravado are not set here, and 71 must be
    ''' computed first.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCON As CLS_CONCEPTO = mCONCEPTOS("43")

            '_____________________________________________________________________________________________________________________________________________

            If mCON.Capturado Then
                If Not mCON.Cap1 = 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf Not mCON.Cap2 = 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf Not mCON.Cap3 = 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else
                mCON.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If

        Catch EX As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured values follow the first-nonzero-Cap rule, and Exento and Gravado are left
    ''' unchanged.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCON As CLS_CONCEPTO = mCONCEPTOS("43A")

            '_____________________________________________________________________________________________________________________________________________

            If mCON.Capturado Then
                If Not mCON.Cap1 = 0 Then
                    mCON.Total = mCON.Cap1
                ElseIf Not mCON.Cap2 = 0 Then
                    mCON.Total = mCON.Cap2
                ElseIf Not mCON.Cap3 = 0 Then
                    mCON.Total = mCON.Cap3
                Else
                    mCON.Total = 0
                End If
            Else
                ' This uses the same formula as concept 43, but based on concept 54A.
                mCON.Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If

        Catch EX As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Consolidates 44, 44A and 28 into one amount and then zeroes those three Totals whether or
    ''' not 44Z was captured, so it must run after them. If captured with all Caps zero, 44Z keeps
    ''' its prior Total. For example, 3000 + 3000 + 500 gives 6500. Their Exento values and EX44 are
    ''' left as they were.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONs("44Z").Capturado() Then
                If Not mCONs("44Z").Cap1 = 0 Then
                    mCONs("44Z").Total = mCONs("44Z").Cap1
                ElseIf Not mCONs("44Z").Cap2 = 0 Then
                    mCONs("44Z").Total = mCONs("44Z").Cap2
                ElseIf Not mCONs("44Z").Cap3 = 0 Then
                    mCONs("44Z").Total = mCONs("44Z").Cap3
                End If
            Else
                mCONs("44Z").Total = mCONs("44").Total + mCONs("44A").Total + mCONs("28").Total
            End If

            ' Only the Totals are cleared here; the Exento values already written for 44 and 44A
            ' remain.
            mCONs("44").Total = 0
            mCONs("44A").Total = 0
            mCONs("28").Total = 0

            mCONs("44Z").Exento = 0
            mCONs("44Z").Gravado = 0

        Catch EX As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & EX.Message)
        End Try
    End Function

    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Counted days are DVIG, DVAC, SEPD and DPEND minus the excess of DAUS over DIASO. The
            ' compound -= subtracts the whole difference (DAUS - DIASO).
            Dim mDVTO As Double = mCONs("DVIG").Total + mCONs("DVAC").Total + mCONs("SEPD").Total + mCONs("DPEND").Total
            mDVTO -= mCONs("DAUS").Total - mCONs("DIASO").Total

            'aqui saco los dias si el trabajador ingreso en periodo de calculo
            If mTRAB.FechaIngreso >= mPER.FechaInicial And mTRAB.FechaIngreso <= mPER.FechaFinal Then
                ' A hire date inside the period replaces the count with inclusive calendar days to
                ' the period end, so hiring on the 10th of a period ending the 15th gives 6.
                mDVTO = DateDiff(DateInterval.Day, mTRAB.FechaIngreso, mPER.FechaFinal) + 1
            End If

            Dim mDVTO_A As Double = mANU("DVIG").AcumuladoMensual + mANU("DVAC").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + mANU("DPEND").AcumuladoMensual
            mDVTO_A -= mANU("DAUS").AcumuladoMensual - mANU("DIASO").AcumuladoMensual

            Dim mDVTO_TOTAL As Double = mDVTO + mDVTO_A

            Dim mSALARIO_VTO, mEXENTO_LOS, GRAVADO_LOS, mTOTAL_LOS As Double
            Dim mSALARIO_CP, maySS, mVTO_SC, mCOMP_SC As Double
            Dim DIAS_MES As Integer = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            Dim mSALARIO_MIN As Double = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mEXENCION As Double = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The computed amount is capped at the base times period days plus DPEND. Exemption
            ' room is 30 times the exemption base minus EX49 already accumulated this month,
            ' floored at zero. For example, 3000 - 1200 gives 1800.
            mSALARIO_VTO = mSALARIO_MIN * (mPER.Dias + mCONs("DPEND").Total)
            mEXENTO_LOS = mEXENCION * 30

            mEXENTO_LOS -= mANU("EX49").AcumuladoMensual
            mEXENTO_LOS = IIf(mEXENTO_LOS <= 0, 0, mEXENTO_LOS)

            mCOMP_SC = 0
            ' A captured Cap1 is taken as the amount without the salary cap, but its exempt part
            ' is still limited by the remaining exemption room.
            If mCONs("45").Capturado Then
                If Not mCONs("45").Cap1 = 0 Then
                    mCOMP_SC = mCONs("45").Cap1
                Else
                    mCOMP_SC = 0
                End If


                If mCOMP_SC > mEXENTO_LOS Then
                    mVTO_SC = mEXENTO_LOS
                Else
                    mVTO_SC = mCOMP_SC


                End If
            Else

                ' Category "S" prorates a fixed parameter amount by counted days over period days;
                ' for example, 1500 / 15 * 13 gives 1300. Other workers get daily salary times
                ' days times the ValesDespensaCp rate.
                If mTRAB.CategoriaFactor.Trim = "S" Then
                    mCOMP_SC = gPARAMS02.ValesDespensaSc / mPER.Dias * mDVTO

                Else
                    mSALARIO_CP = gPARAMS02.ValesDespensaCp
                    mCOMP_SC = mTRAB.SueldoDiario * mDVTO * mSALARIO_CP
                End If

                If mCOMP_SC > mSALARIO_VTO Then
                    mCOMP_SC = mSALARIO_VTO
                End If

                If mCOMP_SC > mEXENTO_LOS Then
                    mVTO_SC = mEXENTO_LOS
                Else
                    mVTO_SC = mCOMP_SC


                End If
            End If

            ' Nothing is written when the amount is zero or negative, so 45, 49 and EX49 keep any
            ' earlier values. Otherwise 49 and EX49 carry the exempt part, and PSGR receives the
            ' excess. For example, an amount of 2000 with 1800 exempt adds 200.
            If mCOMP_SC > 0 Then

                mCONs("45").Total = mCOMP_SC
                mCONs("45").Exento = mVTO_SC
                mCONs("49").Total = mVTO_SC
                mCONs("EX49").Total = mVTO_SC


                mCONs("PSGR").Total += mCONs("45").Total - mCONs("45").Exento

            End If

        Catch EX As Exception
            ' The worker key is included so the failing worker can be identified during a batch
            ' run.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & EX.Message)
        End Try
    End Function

#End Region

End Class
