' Computes individual payroll perception concepts for one worker and period, each method reading
' and writing entries of the concept collection by code. A method takes its concept's Total from
' the captured values (Cap1 to Cap3) or computes it from worker, period and parameter data. It
' then splits Total into Exento and Gravado and, for most concepts, adds an amount to the shared
' running totals PGR1 or PGR2. Because those totals are accumulated with +=, each method should
' run once per calculation. Day concepts such as DNOM, DPEND, DVIG, DAUS and DIAST must already
' hold their values before the methods that read them run.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes concept 27B from its captured Cap1 and counts the whole amount as taxable. Total is
    ''' not cleared first, so when 27B is not captured, the value it already holds is what is added
    ''' to PGR1 and becomes Gravado.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                '********************************************************************************************************
                'ASIGNA VARIABLES
                '********************************************************************************************************
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                ' PGR1 is accumulated rather than assigned, so running this method twice in one
                ' calculation adds 27B twice.
                .Item("PGR1").Total += .Item("27B").Total

                '********************************************************************************************************
                'CALCULO EXENTO
                '********************************************************************************************************
                .Item("27B").Exento = 0
                ' With Exento fixed at 0, Gravado always equals Total; for example, a captured 500
                ' gives Gravado 500.
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            ' As in each method here, the exception is shown and not rethrown, so the caller
            ' carries on. Fields assigned before the failing line, such as a PGR total already
            ' increased, keep their new values.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 27B, except that Total is reset to 0 first, so an uncaptured 27D adds
    ''' nothing to PGR1 and leaves Gravado at 0.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    ''********************************************************************************************************
                    ''ASIGNA VARIABLES
                    ''********************************************************************************************************
                    .Item("27D").Total = 0
                    If .Item("27D").Capturado Then
                        .Item("27D").Total = .Item("27D").Cap1
                    End If

                    ' The full Total goes to PGR1 because nothing of 27D is exempt.
                    .Item("PGR1").Total += .Item("27D").Total

                    ''********************************************************************************************************
                    ''CALCULO EXENTO
                    ''********************************************************************************************************
                    .Item("27D").Exento = 0
                    .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reset-then-capture pattern as in 27D: only a captured Cap1 produces a nonzero Total, and all
    ''' of it is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    ''********************************************************************************************************
                    ''ASIGNA VARIABLES
                    ''********************************************************************************************************
                    .Item("27E").Total = 0
                    If .Item("27E").Capturado Then
                        .Item("27E").Total = .Item("27E").Cap1
                    End If

                    .Item("PGR1").Total += .Item("27E").Total

                    ''********************************************************************************************************
                    ''CALCULO EXENTO
                    ''********************************************************************************************************
                    .Item("27E").Exento = 0
                    .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reset-then-capture pattern for concept 28: an uncaptured concept ends with Total, Exento and
    ''' Gravado all at 0 and adds 0 to PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS

                    ''********************************************************************************************************
                    ''ASIGNA VARIABLES
                    ''********************************************************************************************************
                    .Item("28").Total = 0
                    If .Item("28").Capturado Then
                        .Item("28").Total = .Item("28").Cap1
                    End If

                    .Item("PGR1").Total += .Item("28").Total

                    ''********************************************************************************************************
                    ''CALCULO EXENTO
                    ''********************************************************************************************************
                    .Item("28").Exento = 0
                    .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 29, which p_29_OTRAS_PERCEPCIONES_ also writes and adds to PGR1. If both run
    ''' in one calculation, 29's Total is counted in PGR1 twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS

                    ''********************************************************************************************************
                    ''ASIGNA VARIABLES
                    ''********************************************************************************************************
                    .Item("29").Total = 0
                    If .Item("29").Capturado Then
                        .Item("29").Total = .Item("29").Cap1
                    End If

                    .Item("PGR1").Total += .Item("29").Total

                    ''********************************************************************************************************
                    ''CALCULO EXENTO
                    ''********************************************************************************************************
                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reset-then-capture pattern for concept 29B, with the whole captured Cap1 added to PGR1 and
    ''' treated as taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS

                    ''********************************************************************************************************
                    ''ASIGNA VARIABLES
                    ''********************************************************************************************************
                    .Item("29B").Total = 0
                    If .Item("29B").Capturado Then
                        .Item("29B").Total = .Item("29B").Cap1
                    End If

                    .Item("PGR1").Total += .Item("29B").Total

                    ''********************************************************************************************************
                    ''CALCULO EXENTO
                    ''********************************************************************************************************
                    .Item("29B").Exento = 0
                    .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. For example, Cap1 0,
    ''' Cap2 250 and Cap3 400 give 250. When all three are 0, Total is not reset and keeps whatever
    ''' it held.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                ''********************************************************************************************************
                ''ASIGNA VARIABLES
                ''********************************************************************************************************
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                ' Whatever Total was chosen or kept above is added to PGR1 in full.
                .Item("PGR1").Total += .Item("29").Total

                ''********************************************************************************************************
                ''CALCULO EXENTO
                ''********************************************************************************************************
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 30 and its exempt share. The limit is 30 days of the daily value picked by
    ''' Exento_UMA, reduced by the year's EX30 accumulation in mANUALES. The taxable excess is added
    ''' to PGR2, and the exempt amount is written to EX30 in the current concepts.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS


                ''********************************************************************************************************
                ''VARIABLES
                ''********************************************************************************************************
                If .Item("30").Capturado Then
                    ' When captured, a nonzero Cap1 is a day count multiplied by SueldoDiario, so
                    ' Cap1 15 with SueldoDiario 400 gives 6000. Cap2 is a fixed amount used only
                    ' when Cap1 is 0, and both at 0 give 0.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When not captured, Cap1 is still read as days, so whatever Cap1 holds (0
                    ' gives 0) drives Total.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If


                ''********************************************************************************************************
                ''CALCULAR LIMITE EXENTO
                ''********************************************************************************************************
                Dim mEXENTO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                '********************************************************************************************************
                'RESTAR ACUMULADO EN AÑO DE CONCEPTO EXCENTO DE IMSS
                '********************************************************************************************************
                If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    ' The limit and the year's accumulation are compared through their string
                    ' forms. When they print identically, the remaining limit is 0; otherwise the
                    ' accumulation is subtracted from the limit.
                    mEXENTO = 0
                Else
                    mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' Clamps the remaining limit at 0 once the year's accumulation passes it. For
                ' example, a limit of 3000 with an accumulation of 3500 gives -500, which becomes
                ' 0, and the whole Total is taxable.
                mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)

                ''********************************************************************************************************
                ''CALCULAR EXENTO
                ''********************************************************************************************************
                If .Item("30").Total > mEXENTO Then
                    ' Total above the remaining limit: the exempt part is capped. For example, a
                    ' remaining limit of 2000 and a Total of 6000 give EX30 2000, PGR2 increased
                    ' by 4000, Exento 2000 and Gravado 4000.
                    .Item("EX30").Total = mEXENTO
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the limit, the whole Total is exempt, EX30 equals Total, and the
                    ' amount added to PGR2 is 0.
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
    ''' Year-end bonus paid inside the regular payroll. A captured amount is used as is; otherwise a
    ''' daily share of the yearly bonus days from the integration table is prorated over the
    ''' period's days. The exempt limit here is 30 times the daily value, reduced by the year's
    ''' accumulation in EX30, and no PGR total is updated.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' The three nested With blocks resolve unqualified members to the concept collection, so
        ' .Item refers to mCONCEPTOS.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        '********************************************************************************************************
                        'EXENTO
                        '********************************************************************************************************
                        Dim mEXENTO_UMA As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Example: a daily value of 100 gives an exempt limit of 3000 before the year's accumulation.
                        Dim mEXENTO_30_DIAS_UMA As Double = mEXENTO_UMA * 30
                        ' Unlike p_30_AGUINALDO_, the year's EX30 accumulation is subtracted
                        ' directly with no string equality test, then clamped at 0.
                        mEXENTO_30_DIAS_UMA -= mANUALES.Item("EX30").AcumuladoAnual
                        mEXENTO_30_DIAS_UMA = IIf(mEXENTO_30_DIAS_UMA <= 0, 0, mEXENTO_30_DIAS_UMA)

                        '********************************************************************************************************
                        'BUSCAR EL AGUIANALDO QUE CORRESPONDE
                        '********************************************************************************************************
                        Dim mDIAS_DEL_MES As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                        ' Here a captured Cap1 is the amount itself, not a day count as in
                        ' p_30_AGUINALDO_, and Exento becomes the smaller of Total and the
                        ' remaining limit.
                        If .Item("30").Capturado Then
                            'EL PATRON CAPTURO CUANTO ES EL AGUINALDO A PAGAR
                            .Item("30").Total = .Item("30").Cap1

                            ' The test is strict. When the limit equals Total, the else branch
                            ' sets Exento to the limit, which equals Total, and Gravado to 0, so
                            ' the result is the same.
                            If mEXENTO_30_DIAS_UMA > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = mEXENTO_30_DIAS_UMA
                                .Item("30").Gravado = .Item("30").Total - mEXENTO_30_DIAS_UMA
                            End If

                            ' EX30 mirrors the exempt amount of concept 30 in the current
                            ' concepts.
                            .Item("EX30").Total = .Item("30").Exento
                        Else
                            ' mAguinaldoGlobal adds one extra day to the prorated day count only
                            ' when every condition on the next line holds; otherwise it stays 0.
                            Dim mAguinaldoGlobal As Integer = 0
                            ' The conditions are: the month of FechaInicial has 31 days, Categoria
                            ' starts with "Q", IsMesFin is true, the trimmed TipoTrabajador starts
                            ' with "C", and gPARAMS02.PagoConfianza is true. VB And does not
                            ' short-circuit, so all parts are evaluated, and a TipoTrabajador of
                            ' Nothing throws on Trim.
                            If mDIAS_DEL_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                                mAguinaldoGlobal = 1
                            End If

                            '********************************************************************************************************
                            'OBTIENE LA ANTIGUEDAD EN AÑOS
                            '********************************************************************************************************
                            Dim mANTIGUEDADxAÑOS As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                            '********************************************************************************************************
                            'Si no tiene captura, se calcula automaticamente, de acuerdo a años de antiguedad
                            '********************************************************************************************************
                            Dim aFILAS() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDADxAÑOS & "'")
                            ' The table filter matches the trimmed worker type, with apostrophes
                            ' doubled for the Select expression, and completed years plus one, so
                            ' two completed years use the row for 3. When no row matches, this
                            ' factor stays 0, which makes Total, Exento and Gravado all 0.
                            Dim mDIAS_AGUINALDOS_IMSS As Double
                            If aFILAS.Length > 0 Then
                                ' Only the first matching row is used. CInt rounds a fractional
                                ' dias_aguinaldo, and dividing by 365 gives a daily share; for
                                ' example, 15 days gives about 0.041096.
                                Dim mDIAS As Integer = CInt(aFILAS(0).Item("dias_aguinaldo"))
                                mDIAS_AGUINALDOS_IMSS = mDIAS / 365
                            End If
                            ' Cap1 is overwritten with the daily share, so after an uncaptured
                            ' run, Cap1 holds that factor rather than days or an amount.
                            .Item("30").Cap1 = mDIAS_AGUINALDOS_IMSS

                            'y aqui es donde lo prorateamos si es el primer caso
                            .Item("30").Total = ((.Item("30").Cap1 * (.Item("DNOM").Total + .Item("DPEND").Total + mAguinaldoGlobal)) * mTRABAJADOR.SueldoDiario)
                            ' Worked example: a factor of 15/365 with DNOM 15, DPEND 0 and one
                            ' extra day gives 0.041096 × 16 ≈ 0.6575. Multiplied by a SueldoDiario
                            ' of 400, that is about 263.01, which is all exempt against a
                            ' remaining limit of 3000.
                            If mEXENTO_30_DIAS_UMA > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = mEXENTO_30_DIAS_UMA
                                .Item("30").Gravado = .Item("30").Total - mEXENTO_30_DIAS_UMA
                            End If

                            ' As in the captured branch, EX30 carries the exempt amount.
                            .Item("EX30").Total = .Item("30").Exento
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 31 and its exempt share against a limit of 15 days of the daily value
    ''' picked by Exento_UMA. This limit is not reduced by any annual accumulation, since no
    ''' mANUALES is passed. Only the taxable excess is added to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ''********************************************************************************************************
                        ''ASIGNA VARIABLES
                        ''********************************************************************************************************
                        If .Item("31").Capturado Then
                            ' Captured values use the first nonzero of Cap1, Cap2 and Cap3, else
                            ' 0. When not captured, Total keeps its current value.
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

                        ''********************************************************************************************************
                        ''CALCULO EXENTO
                        ''********************************************************************************************************
                        Dim mEXENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' Worked example: a daily value of 100 gives a limit of 1500. A Total of
                        ' 2000 gives EX31 1500, PGR2 increased by 500 and Gravado 500, while a
                        ' Total of 1200 is all exempt and adds 0 to PGR2.
                        If .Item("31").Total > mEXENTO Then
                            .Item("EX31").Total = mEXENTO
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = mEXENTO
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
    ''' Same pattern as 27B: Total is not reset, a captured Cap1 replaces it, and the whole amount
    ''' is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                ''********************************************************************************************************
                ''ASIGNA VARIABLES
                ''********************************************************************************************************
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total

                ''********************************************************************************************************
                ''CALCULO EXENTO
                ''********************************************************************************************************
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is Cap1, else Cap2, else 0; when not captured, Total keeps its current
    ''' value. The entire amount is taxable and goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ''********************************************************************************************************
                ''ASIGNA VARIABLES
                ''********************************************************************************************************
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total

                ''********************************************************************************************************
                ''CALCULO EXENTO
                ''********************************************************************************************************
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 40. Captured amounts are used as entered. Otherwise Total is computed from
    ''' parameters by worker category and capped at the daily value times DNOM. Nothing is added to
    ''' PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ''********************************************************************************************************
            ''VARIABLES
            ''********************************************************************************************************
            With mTRABAJADOR

                ' AplicaUma must equal the exact string "SI" to select UMA_Diario; any other value
                ' selects SalarioMinimoDf.
                Dim mUMA_DIARIO As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSMGDF As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDIAS_NOMINA As Double = mCONCEPTOS.Item("DNOM").Total()
                ' Example: a daily value of 100 with DNOM 15 gives a cap of 1500.
                Dim mLIMITE_EXENTO As Double = mUMA_DIARIO * mDIAS_NOMINA

                With mCONCEPTOS.Item("40")

                    ''********************************************************************************************************
                    ''ASIGNA VARIABLES
                    ''********************************************************************************************************
                    If .Capturado Then
                        ' Captured values take the first nonzero of Cap1, Cap2 and Cap3, else 0,
                        ' and this branch skips the cap below.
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
                        ''********************************************************************************************************
                        ''CALCULO
                        ''********************************************************************************************************
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = mUMA_DIARIO * gPARAMS02.PremioPuntualidadCp * ((mCONCEPTOS.Item("DVIG").Total) - (mCONCEPTOS.Item("DAUS").Total))
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                ' Example: a daily value of 100, Sp 0.1, DVIG 15 and DAUS 2 give
                                ' 100 × 0.1 × 13 = 130.
                                .Total = mUMA_DIARIO * gPARAMS02.PremioPuntualidadSp * ((mCONCEPTOS.Item("DVIG").Total) - (mCONCEPTOS.Item("DAUS").Total))
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Sc is spread over a 15-day basis. For example, Sc 300 with 13
                                ' days gives 300 / 15 × 13 = 260.
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * ((mCONCEPTOS.Item("DVIG").Total) - (mCONCEPTOS.Item("DAUS").Total))
                            End If
                        End If

                        ' Only computed amounts are capped. A Total equal to the cap is left at
                        ' the same value.
                        If .Total >= mLIMITE_EXENTO Then
                            .Total = mLIMITE_EXENTO
                        End If
                    End If

                    ' Although the cap uses the name mLIMITE_EXENTO, Exento is 0, so the whole
                    ' Total is taxable.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 40B. A captured Cap1 is used as is. Otherwise fixed amounts are set by
    ''' company, branch and job-code prefix, with the company 001 amounts removed when there are net
    ''' absences. Total is then added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ''********************************************************************************************************
                ''VARIABLES
                ''********************************************************************************************************
                With mTRABAJADOR

                    ''********************************************************************************************************
                    ''ASIGNA VARIABLES
                    ''********************************************************************************************************
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else

                        ' Net absences are DAUS minus DIAST, floored at 0. For example, DAUS 3 and
                        ' DIAST 1 give 2, while DAUS 1 and DIAST 2 give -1, which becomes 0.
                        Dim mFALTAS As Double = mCONCEPTOS.Item("DAUS").Total() - mCONCEPTOS.Item("DIAST").Total()
                        mFALTAS = IIf(mFALTAS < 0, 0, mFALTAS)

                        ' The three company 001 checks are separate Ifs, and the prefixes 188, 187
                        ' and 32 cannot match the same job code, so at most one amount is set.
                        ' When none match, Total keeps its prior value.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        'se quita el premio de puntualidad si hay faltas
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If mFALTAS > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If

                        ' This rule runs after the absence check and only that check covers
                        ' company 001, so the 100 for company 005, branch 012, job prefix 188 is
                        ' not reduced by absences.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If

                    End If

                    ' Added to PGR1 whether Total came from a capture, a rule, or its prior value.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total

                    ''********************************************************************************************************
                    ''CALCULO EXENTO
                    ''********************************************************************************************************
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 41 like concept 40, with the same cap of the daily value times DNOM applied
    ''' only to computed amounts, and with nothing added to PGR totals.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ''********************************************************************************************************
            ''VARIABLES
            ''********************************************************************************************************
            With mTRABAJADOR

                ' As in concept 40, only the exact string "SI" in AplicaUma selects UMA_Diario.
                Dim mUMA_DIARIO As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSMGDF As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDIAS_NOMINA As Double = mCONCEPTOS.Item("DNOM").Total()
                Dim mLIMITE_EXENTO As Double = mUMA_DIARIO * mDIAS_NOMINA

                With mCONCEPTOS.Item("41")

                    ''********************************************************************************************************
                    ''ASIGNA VARIABLES
                    ''********************************************************************************************************
                    If .Capturado Then
                        ' Captured values take the first nonzero of Cap1, Cap2 and Cap3, else 0,
                        ' without the cap.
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
                        ''********************************************************************************************************
                        ''CALCULO
                        ''********************************************************************************************************
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' For CategoriaFactor "C", a positive Cp pays a multiple of the daily
                            ' value per day of DVIG minus DAUS, else a positive Cc is a flat
                            ' amount.
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mUMA_DIARIO * gPARAMS02.PremioAsistenciaCp * ((mCONCEPTOS.Item("DVIG").Total) - (mCONCEPTOS.Item("DAUS").Total))
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' For other categories, Sc is checked before Sp, the reverse of
                            ' concept 40's order, so when both are positive, the 15-day prorated
                            ' Sc amount wins. For example, Sc 300 and 13 days give 260.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * ((mCONCEPTOS.Item("DVIG").Total) - (mCONCEPTOS.Item("DAUS").Total))
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = mUMA_DIARIO * gPARAMS02.PremioAsistenciaSp * ((mCONCEPTOS.Item("DVIG").Total) - (mCONCEPTOS.Item("DAUS").Total))
                            End If
                        End If

                        ' The cap uses the same >= test as concept 40, so an equal Total is
                        ' unchanged.
                        If .Total >= mLIMITE_EXENTO Then
                            .Total = mLIMITE_EXENTO
                        End If
                    End If

                    ' Exento is 0 here too, so the whole capped Total is taxable.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
