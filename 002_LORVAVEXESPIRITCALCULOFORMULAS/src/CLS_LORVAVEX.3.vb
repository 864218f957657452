' Computes one worker's payroll concepts for one period and writes each result as Total, Exento
' and Gravado on the keyed entries of mCONCEPTOS. Each method takes a manually captured amount
' (Cap1, Cap2 or Cap3) when one exists, or else derives it from day-count concepts (DVIG, DAUS,
' DPEND, DNOM and others), the worker's SueldoDiario and the global parameters in gPARAMS02.
' Several methods also add to shared running totals (PGR1, PGR2, EXEN) with +=, so each one should
' run once per calculation, after the day-count concepts are filled. p_44 and p_44A feed p_44Z,
' and p_45 feeds d_53, so those pairs depend on call order. Every method catches its own
' exception, shows the message in a message box and returns, keeping any concept values already
' written.
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Imports LORVAVEX.ESPIRIT.CALCULO.TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.ACUMULADO
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES.CUENTAS
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.MOD_CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ESPIRITcomn
Imports LORVAVEX.ESPIRIT.MOD_HARD
Imports LORVAVEX.ESPIRIT.MOD_TEXTO
Imports System.Runtime.InteropServices
Imports LORVAVEX.ESPIRIT.CONCEPTOS


Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO



#Region "NOMINAS"

    '//'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '//'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '       ******     GASTOS    *****
    '//
    '//
    '//'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '//'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        'EX30    ESPCION DE AGUINALDO   9826
        'PGRV    PERCEPCIONES GRAVADAS  9829
        Try

            ' The outer With makes the .Item calls in the PGR2 lines refer to mCONCEPTOS; the
            ' other lines name the collection explicitly.
            With mCONCEPTOS
                ' For a captured entry, Cap1 is a number of days at the daily salary and Cap2 is a
                ' fixed amount. Example: Cap1 = 15 and SueldoDiario = 200 give Total = 3000. When
                ' both are zero the Total is forced to 0.
                If mCONCEPTOS.Item("30").Capturado = True Then
                    If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2

                    Else
                        mCONCEPTOS.Item("30").Total = 0

                    End If
                Else
                    ' When the entry is not captured, the same days-times-salary formula still
                    ' applies, so a zero Cap1 gives a Total of 0.
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'Fija el monto exento 
                Dim mEXENTO As Double = gPARAMS02.SalarioMinimoZona * 30

                'Altera el monto exento en base del acumulado de aguinaldos del trabajador
                mEXENTO -= mANUALES("EX30").AcumuladoAnual

                ' The exempt limit shrinks by the EX30 amount already exempted this year. Example:
                ' SalarioMinimoZona = 100 gives 3000, and an annual EX30 of 1000 leaves 2000. A
                ' negative result is clamped to 0.
                mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)

                ' A fully used-up limit becomes 0.01, so the worker still gets an exempt part of
                ' one cent. Everything above that cent goes to the taxable side.
                If mEXENTO = 0 Then mEXENTO = 0.01

                'Validaciones 
                If mCONCEPTOS.Item("30").Total > mEXENTO Then

                    ' Over the limit, the exempt part is the limit and the rest is added to PGR2.
                    ' Example: Total 3000 with limit 2000 gives EX30 = 2000, PGR2 += 1000, Exento
                    ' = 2000 and Gravado = 1000.
                    mCONCEPTOS.Item("EX30").Total = mEXENTO
                    ' PGR2 accumulates with +=, so calling this method twice in one calculation
                    ' adds the taxable part twice.
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    mCONCEPTOS.Item("30").Exento = mEXENTO
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

                Else
                    ' At or under the limit, the whole amount is exempt. EX30 equals Total, PGR2
                    ' gains 0 and Gravado comes out 0.
                    mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

                End If
            End With

        Catch Ex As Exception

            ' The error is only displayed. Any totals set before the failure stay in place, and
            ' the caller is not told.
            MessageBox.Show("p_30_AGUINALDO_ : " & Ex.Message)

        End Try

    End Function

    '//'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '//'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '       ******     REPARTO    *****
    '//
    '//
    '//'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '//'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function p_31_PTU_PAGO_( _
                       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'EX31   REPARTO DE UTILIDADES 9823
        'PERCEPCIONES GRAVADAS 9830
        Try
            ' Of the nested With blocks, the innermost (mCONCEPTOS) governs the .Item calls below.
            ' mTRABAJADOR and mPERIODO are used by their explicit names.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Captured values are tried in order: Cap1, then Cap2, then Cap3, and each
                        ' is taken as a plain amount. If the entry is not captured, Total keeps
                        ' whatever value it already had when this method was entered.
                        If mCONCEPTOS.Item("31").Capturado = True Then

                            If mCONCEPTOS.Item("31").Cap1 <> 0 Then
                                mCONCEPTOS.Item("31").Total = mCONCEPTOS.Item("31").Cap1

                            ElseIf mCONCEPTOS.Item("31").Cap2 <> 0 Then
                                mCONCEPTOS.Item("31").Total = mCONCEPTOS.Item("31").Cap2

                            ElseIf mCONCEPTOS.Item("31").Cap3 <> 0 Then
                                mCONCEPTOS.Item("31").Total = mCONCEPTOS.Item("31").Cap3

                            Else
                                mCONCEPTOS.Item("31").Total = 0

                            End If
                        End If

                        'SE TOMA EL PROMEDIO PARA EXENTAR
                        Dim mEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' The exempt limit is 15 times the value from GetSalarioMinimo_. Example:
                        ' 100 gives 1500. Unlike p_30, no annual accumulation is subtracted and no
                        ' 0.01 floor is applied.
                        If mCONCEPTOS.Item("31").Total > mEXENTO Then

                            ' Example: a Total of 2000 against a limit of 1500 gives EX31 = 1500,
                            ' PGR2 += 500, Exento = 1500 and Gravado = 500.
                            mCONCEPTOS.Item("EX31").Total = mEXENTO
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                            mCONCEPTOS.Item("31").Exento = mEXENTO
                            mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento

                        Else
                            ' At or under the limit, EX31 takes the full Total and nothing is
                            ' added to PGR2.
                            mCONCEPTOS.Item("EX31").Total = mCONCEPTOS.Item("31").Total
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                            mCONCEPTOS.Item("31").Exento = mCONCEPTOS.Item("31").Total
                            mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento

                        End If
                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 40 from a captured amount, or from gPARAMS02 settings chosen by the worker's
    ''' CategoriaFactor. The result is capped by days and is always fully taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Prima de Puntualidad < Dias Horas > ND PJ RJ FA
        'PERCEPCIONES EXENTAS      9827	<30101500009827000>  0,000000
        'Prima de Puntualidad       30101500009810000          0,000000
        'PERCEPCIONES GRAVADAS     9829                        9.299,178621 

        Try
            With mTRABAJADOR
                '''''''''''Asigna parametros generales necesarios para calculo
                Dim mSM_DF As Double = gPARAMS02.SalarioMinimoDf
                Dim mSM_ZONA As Double = gPARAMS02.SalarioMinimoZona
                Dim mTOPE As Double
                Dim mDIAS As Double
                ' The cap is SalarioMinimoDf times the DNOM days. Example: 100 times 15 gives
                ' 1500. With DNOM = 0 the cap is 0, and any non-negative computed amount is cut to
                ' 0.
                mDIAS = mCONCEPTOS("DNOM").Total
                mTOPE = mSM_DF * mDIAS
                With mCONCEPTOS("40")
                    '''''''''''Asigna parametros generales necesarios para calculo
                    If .Capturado Then
                        ' A captured amount is taken as-is, with Cap1 preferred over Cap2 and then
                        ' Cap3. Captured amounts skip the cap further down.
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
                        'Validacion de quien pagan y si la categoria es diferente
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' validacion por el PreMIO DE PUNTUALIDAD
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                '''''''''''Asigna parametros generales necesarios para calculo
                                .Total = mSM_DF * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                            Else
                                If gPARAMS02.PremioPuntualidadCc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadCc
                                End If
                            End If
                        Else
                            If (gPARAMS02.PremioPuntualidadSp > 0) Then
                                ' Other categories try the per-day factor Sp first. If none of the
                                ' parameters in the chosen branch is positive, Total keeps its
                                ' earlier value before the cap is applied.
                                .Total = mSM_DF * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                            Else
                                If (gPARAMS02.PremioPuntualidadSc > 0) Then
                                    ' Sc is treated as an amount per 15 days and prorated by the
                                    ' day count. Example: 300 / 15 × 14 = 280.
                                    .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                                End If
                            End If
                        End If
                        '''''''''''''''''TOPES'''''''''''''''''''''''''''''''
                        If .Total >= mTOPE Then
                            ' The cap applies to every computed amount. Example: 2000 against a
                            ' cap of 1500 becomes 1500.
                            .Total = mTOPE
                        End If
                        '''''''''''''''''TOPES''''''''''''''''''''''''''''''
                    End If

                    ' No part of this concept is exempt, so Gravado always equals Total.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as p_40 for concept 41: a captured amount, or a category-driven
    ''' formula capped at SalarioMinimoDf times DNOM, with the whole amount taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'PRIMA DE ASISTENCIA < Dias Horas > ND PJ RJ FA
        'PERCEPCIONES EXENTAS      PRIMAS            -
        '                          9827        -
        '9827	<30101500019827000>	Premios Puntualidad	0,000000
        'PERCEPCIONES GRAVADAS     PRIMAS            -
        '                          9829        -
        '9829	<40101500010000000>	Percepciones Gravables	4.825,173768
        Try
            With mTRABAJADOR
                ''''''''Asigna parametros generales necesarios para calculo
                Dim mSM_DF As Double = gPARAMS02.SalarioMinimoDf
                Dim mSM_ZONA As Double = gPARAMS02.SalarioMinimoZona
                Dim mTOPE As Double
                Dim mDIAS As Double
                mDIAS = mCONCEPTOS("DNOM").Total
                mTOPE = mSM_DF * mDIAS
                With mCONCEPTOS("41")
                    ''''''''Asigna parametros generales necesarios para calculo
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
                        ' Category "C" uses the per-day Cp factor, or else the fixed Cc amount.
                        ' Example: SalarioMinimoDf 100 × Cp 0.05 × 14 days = 70.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            '''''''Asigana valor
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mSM_DF * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                            Else
                                If gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaCc

                                End If
                            End If
                        Else
                            ' Unlike p_40, the amount per 15 days (Sc) is checked before the
                            ' per-day factor (Sp). When both are positive, Sc wins. Example: Sc
                            ' 300 over 14 days gives 280.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                            Else
                                If gPARAMS02.PremioAsistenciaSp > 0 Then
                                    .Total = mSM_DF * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                                End If
                            End If
                        End If
                        ''''''''''''''''''''''TOPES'''''''''''''''''''''''''''''''
                        If .Total >= mTOPE Then
                            ' A computed amount at or above the cap is set to the cap. Captured
                            ' amounts never reach this point.
                            .Total = mTOPE
                        End If
                        '''''''''''''''''''''TOPES''''''''''''''''''''''''''''''''
                    End If

                    ' Nothing is exempt, so the whole Total is reported as Gravado.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 42 and its exempt twin EX42 from a captured amount or a salary-based
    ''' percentage. MOD_CALCULO "F" applies special settlement rules, and a payroll of TipoNomina 6
    ''' zeroes the result.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        'FONDO DE AHORRO < Dias Horas > ND PJ RJ FA
        'PERCEPCIONES EXENTAS      FONDO_DE_HORRO-
        '                          9827        -
        '9829	<40101500019827000>	Percepciones No Gravables	3.068,691219


        'PERCEPCIONES GRAVADAS     FONDO_DE_HORRO-
        '                          9830        -
        '9830	<40102100000000000>	Sueldo Asimilable	0,000000

        Dim FA_TRABAJADOR As Double = 0
        Try
            ' This 30 is used both to build the monthly ceiling and to turn it back into a daily
            ' rate. The two uses cancel for the ceiling's per-day value.
            Const DIAS_DEL_PERIODO = 30

            Dim mDiasMaximos As Double
            Dim mDiasACalcular As Double
            Dim mVacaciones As Double
            Dim mAusentismo As Double
            Dim mImporteMaximo As Double
            Dim mPorcentajeTrabajador As Double
            Dim mSALARIO_MINIMO_ZONA As Double
            Dim DiasPago As Integer
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        'Parametros generales 
                        mSALARIO_MINIMO_ZONA = gPARAMS02.SalarioMinimoZona
                        mVacaciones = .Item("DVAC").Total
                        ' In mode "F", vacation days are left out of both the ceiling and the day
                        ' count.
                        If MOD_CALCULO = "F" Then
                            mVacaciones = 0
                        End If
                        '********************************************************************************************************************************
                        mImporteMaximo = (mSALARIO_MINIMO_ZONA * DIAS_DEL_PERIODO * 10 * 0.13)
                        ' The ceiling is SalarioMinimoZona × 30 × 10 × 0.13, divided by 30 and
                        ' multiplied by the paid days. Example: 100 gives 3900, which is 130 per
                        ' day, and 15 days give 1950.
                        mImporteMaximo = (mImporteMaximo / DIAS_DEL_PERIODO) * (mCONCEPTOS("DNOM").Total + mVacaciones + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)
                        '********************************************************************************************************************************
                        DiasPago = mPERIODO.Dias
                        ' A captured Cap1 is taken as the amount, and a zero Cap1 yields 0.
                        ' Captured amounts are not limited by the ceiling.
                        If mCONCEPTOS("42").Capturado Then
                            'CAPTURADO EN vales ahorro 
                            If mCONCEPTOS("42").Cap1 <> 0 Then
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                FA_TRABAJADOR = mCONCEPTOS("42").Total
                            Else
                                FA_TRABAJADOR = 0
                                mCONCEPTOS("42").Total = FA_TRABAJADOR
                            End If

                            ' In mode "F", an entry not flagged IsFiniquito is zeroed in all three
                            ' capture fields and loses its Capturado flag. This changes the stored
                            ' capture, not just this run's result.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                FA_TRABAJADOR = 0
                                mCONCEPTOS("42").Cap1 = FA_TRABAJADOR
                                mCONCEPTOS("42").Cap2 = FA_TRABAJADOR
                                mCONCEPTOS("42").Cap3 = FA_TRABAJADOR
                                mCONCEPTOS("42").Total = FA_TRABAJADOR
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' In the captured path, the whole amount is exempt.
                            mCONCEPTOS("42").Exento = FA_TRABAJADOR
                            mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

                        Else
                            ''******************************************************************
                            '********DEPARTAMENTOS QUE NO SE LE PAGA FONDO********
                            ''NO PAGA CONTABILIDAD
                            ''NO PAGA PLANTA MATERIAS PRIMAS
                            ''NO PAGA TALLER LIMPIEZA Y MANTENIMIENTO
                            ''01015601/TALLER LIMPIEZA Y MANTENIMIENTO                 TL
                            ''01015001/PLANTA MATERIAS PRIMAS (ALMACEN COB Y CALLA)    CC
                            ''01015002/PLANTA MATERIAS PRIMAS (LINEA A)                XO
                            ''01015003/PLANTA MATERIAS PRIMAS (LINEA B)                X1
                            ''01015005/PLANTA MATERIAS PRIMAS (LINEA D)                X3
                            ''01015004/PLANTA MATERIAS PRIMAS (LINEA E)                X2
                            ''01015007/CONTROL CALIDAD PRODUCTO TERMINADO              XZ
                            ''01015102/CONTROL DE CALIDAD COMERCIALIZADO               XY                
                            ''01015500/PLANTA MATERIAS PRIMAS (LINEA F)                XA
                            ''01015600/CONTROL DE CALIDAD MATERIAS PRIMAS (LINEA F)    XB
                            ''01015900/PLANTA MATERIAS PRIMAS (LINEA S)                XC
                            '1016500 /CONTROL/ANALISIS/CALIDADPROD TERM DSTOS         XE
                            '1016600 /CONTROL/ANALISIS/CALIDADMAT PRIMA DSTOS         XF
                            '********DEPARTAMENTOS QUE NO SE LE PAGA FONDO********

                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                ' The department and position lists are matched as comma-delimited
                                ' text. The key must appear with a comma on both sides, so
                                ' ",D1,D2," matches D1. On exit, 42, EX42 and EXEN keep their
                                ' previous values.
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            mDiasACalcular = mCONCEPTOS("DVIG").Total + mVacaciones + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            'base
                            mDiasMaximos = mVacaciones + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            'Ausentismo
                            mAusentismo = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                            ' Days are DVIG plus vacation, DIASC, DPEND and SEPD, minus (DAUS −
                            ' DIASO), floored at 0. Example: 15 + 0 + 0 + 1 + 0 − (2 − 0) = 14.
                            mDiasACalcular = mCONCEPTOS("DVIG").Total + mDiasMaximos - mAusentismo
                            If mDiasACalcular <= 0 Then
                                mDiasACalcular = 0
                            End If


                            ' Only the first character of TipoTrabajador decides the rate: "S"
                            ' uses FondoAhorroSp, and anything else uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mPorcentajeTrabajador = gPARAMS02.FondoAhorroSp
                            Else
                                mPorcentajeTrabajador = gPARAMS02.FondoAhorroCp
                            End If

                            ' Example: SueldoDiario 200 × 14 days × 0.13 = 364. Cap1 then stores
                            ' the day count (14), not the amount.
                            FA_TRABAJADOR = (mTRABAJADOR.SueldoDiario * mDiasACalcular * mPorcentajeTrabajador)

                            'FINIQUITO
                            mCONCEPTOS("42").Cap1 = mDiasACalcular
                            mCONCEPTOS("42").Total = FA_TRABAJADOR

                            ' The same settlement rule as in the captured path zeroes the amount
                            ' here before the ceiling is applied.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                FA_TRABAJADOR = 0
                                mCONCEPTOS("42").Cap1 = FA_TRABAJADOR
                                mCONCEPTOS("42").Cap2 = FA_TRABAJADOR
                                mCONCEPTOS("42").Cap3 = FA_TRABAJADOR
                                mCONCEPTOS("42").Total = FA_TRABAJADOR
                                mCONCEPTOS("42").Capturado = False
                            End If
                            'FIN FINIQUITO

                            If FA_TRABAJADOR > mImporteMaximo Then
                                FA_TRABAJADOR = mImporteMaximo
                            End If


                        End If
                        mCONCEPTOS("42").Total = FA_TRABAJADOR
                        mCONCEPTOS("EX42").Total = FA_TRABAJADOR

                        ' EXEN accumulates with +=, so each call adds this worker's exempt amount
                        ' again.
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS("EX42").Total

                        mCONCEPTOS("42").Exento = FA_TRABAJADOR
                        mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

                        'si la nomina es finiquito !
                        If mPERIODO.TipoNomina = 6 Then
                            ' For TipoNomina 6, the concept and its twin are zeroed after the
                            ' fact. EXEN has already received the EX42 amount above and is not
                            ' reduced here.
                            mCONCEPTOS("42").Total = 0
                            mCONCEPTOS("EX42").Total = 0

                            mCONCEPTOS("42").Exento = 0
                            mCONCEPTOS("42").Gravado = 0
                        End If

                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 takes a captured amount or the Saldo of balance "54". It reports neither an
    ''' exempt nor a taxable part.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DEVOLUCION DE FONDO DE AHORRO
        'PERCEPCIONES GRAVADAS     FONDO_DE_HORRO-
        '                          9830        -
        '9830	<40102100000000000>	Sueldo Asimilable	Neto	34.521,500000

        Try
            With mANUALES
                With mCONCEPTOS("44")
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
                        ' When no balance "54" is found, Total keeps whatever value it already
                        ' had.
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                        End If
                    End If

                    ' Both Exento and Gravado are fixed at 0, whatever the Total is.
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44 for concept 44A, drawing its amount from balance "54A" instead.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DEVOLUCION DE FONDO DE AHORRO
        'PERCEPCIONES GRAVADAS     FONDO_DE_HORRO-
        '                          9830        -
        '9830	<40102100000000000>	Sueldo Asimilable	Neto	34.521,500000


        Try
            With mANUALES
                With mCONCEPTOS("44A")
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
                        ' Without a "54A" balance, the previous Total is left unchanged.
                        If Not mSALDOS.Item("54A") Is Nothing Then
                            .Total = mSALDOS.Item("54A").Saldo
                        End If
                    End If

                    .Exento = 0
                    .Gravado = 0
                End With
            End With

        Catch Ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & Ex.Message)
        End Try
    End Function
    '**********************************************************************************************************************
    'LIQUIDACION_ FONDO DE AHORRO EMPLEADO TRABAJADOR
    '**********************************************************************************************************************
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'PERCEPCIONES GRAVADAS     9830 !!!
        Try
            With mCONCEPTOS
                ' A captured entry whose three capture fields are all zero keeps its previous
                ' Total, because this chain has no Else branch.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If

                Else
                    ' Sums the already-computed 44, 44A and 28 totals, so those concepts must be
                    ' filled before this runs. Example: 1000 + 1000 + 500 = 2500.
                    .Item("44Z").Total = (.Item("44").Total) + (.Item("44A").Total) + (.Item("28").Total)

                End If
                ' The three source totals are cleared whether or not 44Z was captured, so only 44Z
                ' carries the amount afterwards.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                'PERCEPCIONES EXENTAS        -   !!!        NO EXISTE EL CONCEPTO ESTA PEDIENDO MANDATORY !!!
                'PERCEPCIONES GRAVADAS     9830  !!!!          NO EXISTE EL CONCEPTO ESTA PEDIENDO MANDATORY !!!    

                .Item("44Z").Exento = 0
                ' 44Z reports a zero exempt part and a zero taxable part.
                .Item("44Z").Gravado = 0

            End With
        Catch Ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills concept 45 for workers of category "S" from the salary and the days paid. It caps the
    ''' result and copies the capped amount to 49 as its exempt part.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'VALES DE DESPESA ESPIRIT POR DIAS DE PERIODO
        'PERCEPCIONES EXENTAS      VALES_DE_DESP




        'PERCEPCIONES GRAVADAS   45%        
        'IF DIAS TRABAJADOS PERIODO + 
        '   DIAS VACACIONES DEL PERIODO + 
        '   DIAS DE ACUMULDO DE VACACIONES DEL PERIODO
        '   DPEND + DAUS
        'Sin estos:
        '   IF DIAS PAGO + DIAS PENDIENTES

        Dim mDiasOtrosPeriodos As Double
        Dim DiasPeriodo As Integer
        Dim mDiasAcumuladosMes As Double
        Dim mDiasGeneral As Double
        Dim mTOPEACIONAL As Double
        Dim MontoTrabajadorCalculado As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            ' The day count is DVIG + DVAC + SEPD + DPEND, less the net absence
                            ' (DAUS − DIASO). Example: 15 + 0 + 0 + 1 − (2 − 0) = 14.
                            mDiasGeneral = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            mDiasGeneral = mDiasGeneral - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)
                            ' A worker hired inside the period is paid for the inclusive days from
                            ' hiring to period end instead. Example: hired on the 10th, period
                            ' ending on the 15th, gives 6.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                mDiasGeneral = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If
                            mDiasAcumuladosMes = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                            'I NIEGO AUSENTISMO ACUMULADO 
                            mDiasAcumuladosMes = mDiasAcumuladosMes - (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual)
                            mDiasOtrosPeriodos = mDiasGeneral + mDiasAcumuladosMes
                            'mDiasGeneral se usa para sacarle proporcionaL AL monto 

                            DiasPeriodo = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                            ' The cap is SalarioMinimoZona × (15 + DPEND). Example: 100 × 16 =
                            ' 1600.
                            mTOPEACIONAL = gPARAMS02.SalarioMinimoZona * (15 + mCONCEPTOS("DPEND").Total)

                            MontoTrabajadorCalculado = 0

                            ' A captured Cap1 is taken as the amount. A zero Cap1 gives 0, and
                            ' Cap2 and Cap3 are not read.
                            If mCONCEPTOS.Item("45").Capturado Then
                                If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                                    MontoTrabajadorCalculado = mCONCEPTOS.Item("45").Cap1
                                Else
                                    MontoTrabajadorCalculado = 0
                                End If
                            Else
                                ' Categories other than "S" get 0 when nothing is captured.
                                ' Example: 200 × 14 days × 0.1 = 280.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                                    MontoTrabajadorCalculado = mTRABAJADOR.SueldoDiario * mDiasGeneral * gPARAMS02.ValesDespensaSp

                                End If

                            End If
                            ' The cap applies to captured and computed amounts alike. Example:
                            ' 2000 against 1600 becomes 1600.
                            If MontoTrabajadorCalculado > mTOPEACIONAL Then
                                MontoTrabajadorCalculado = mTOPEACIONAL
                            End If

                            mCONCEPTOS.Item("45").Total = MontoTrabajadorCalculado

                            ' After the cap above, 49 receives the full 45 amount as exempt, and
                            ' the Gravado of 45 comes out 0.
                            mCONCEPTOS.Item("49").Total = IIf(mCONCEPTOS.Item("45").Total <= mTOPEACIONAL, mCONCEPTOS.Item("45").Total, mTOPEACIONAL)
                            mCONCEPTOS.Item("49").Exento = mCONCEPTOS.Item("49").Total
                            mCONCEPTOS.Item("45").Gravado = mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("49").Exento


                        End With
                    End With
                End With
            End With
        Catch Ex As Exception
            ' The worker's Clave is included in the message, so the worker whose calculation
            ' failed can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 46 only when Subsidio_Incap is set, from day counts or an amount. The value
    ''' of that setting also decides whether the result is exempt or taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SUBSIDIO POR INCAPACIDAD < Dias Horas > ND PJ RJ FA
        'PERCEPCIONES EXENTAS      SUBSIDIO_POR_INCAPACIDAD
        '                          96460000
        '9825	<30101500009825000>	Subsidio por Incapacidad	10.533,521635


        'PERCEPCIONES GRAVADAS     SUBSIDIO_POR_INCAPACIDAD
        '                          98460000
        '9830	<40102100000000000>	Sueldo Asimilable	0,000000
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' There is no Capturado check here. If all three capture fields are zero,
                    ' Total keeps its earlier value.
                    If gPARAMS02.Subsidio_Incap Then
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            ' Cap1 days are paid at 40 percent of the daily salary. Example: 200 ×
                            ' 0.4 × 3 = 240.
                            mCONCEPTOS.Item("46").Total = (.SueldoDiario * 0.4) * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            ' Cap2 days are paid at the full daily salary (200 × 3 = 600), and
                            ' Cap3 is a plain amount.
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If

                        ' A setting equal to 1 makes the whole amount taxable. Any other value
                        ' that reaches this point makes it fully exempt.
                        mCONCEPTOS.Item("46").Exento = CType(IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS.Item("46").Total), Double)
                        mCONCEPTOS.Item("46").Gravado = CType(IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS.Item("46").Total, 0), Double)
                    End If
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 takes the first non-zero capture field as its amount, adds it to PGR1 and reports
    ''' it as fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AJUSTE_SUELDOS_NETOS
        'PERCEPCIONES EXENTAS      DESCUENTO_DEL_I_S_R._EN_LIQUIDACION
        '                          9901        -
        '           
        'PERCEPCIONES GRAVADAS    AJUSTE_SUELDOS_NETOS
        '                          9902    
        '8810	<30101500008810000>	Ajuste a sueldos netos	1,000000		1,000000

        '8910	<30101500008910000>	Ajuste al finiquito o la liquidacion	0,000000
        '8830	<30101500008830000, N 0.00>	AJUSTE A SUELDOS NETOS	0,000000

        Try
            With mCONCEPTOS
                ' No Capturado flag is consulted. With all capture fields at zero, the earlier
                ' Total is kept and is still added to PGR1.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1

                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2

                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' PGR1 accumulates with +=, so a repeated call adds the amount again.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 in step: a captured Cap1 overrides both, and otherwise 53 copies
    ''' the Total of 45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'PERCEPCIONES GRAVADAS     COMPLEMENTO ISR VALES DESPENSA 9830
        'MONTO EXENTO              INCENTIVOS SALARIALES 8710     

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        If mCONCEPTOS.Item("53").Capturado Then
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                            ' Only the Total of 45 is overwritten here. The exempt and taxable
                            ' values and concept 49 set by p_45 are not recomputed.
                            mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1
                        Else
                            ' Reads the Total of 45 as left by p_45, so this method must run after
                            ' it.
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("45").Total
                        End If

                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & Ex.Message)
        End Try
    End Function


#End Region

End Class
