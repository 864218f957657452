' Computes a set of payroll perception concepts for one worker and one period by reading and
' writing entries of the concept collection it is given, each keyed by a string code. Each method
' sets a concept's Total from its captured amounts (Cap1 to Cap3) or from a formula built on the
' global parameters in gPARAMS02, then splits that Total into Exento and Gravado. Most methods
' also add the amount to a running accumulator, either PGR1 or the PGR2 entry. The methods share
' state only through that collection, the global parameters and the dbTIPOSINTEGRACION table.
' Several of them read day counts such as DNOM, DPEND, DVIG, DAUS and DIAST, so those entries need
' their totals set before these methods run. Both p_29_BONO_ and p_29_OTRAS_PERCEPCIONES_ write
' concept 29 and add it to PGR1.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO

#Region "UTILES ESCOLARES"
    ''' <summary>
    ''' Resets 27E to zero and fills it from Cap1 only when captured, so an uncaptured concept adds
    ''' nothing to PGR1. The whole amount is gravado. Any exception is shown in a message box and
    ''' not rethrown, so updates already made stay in the collection.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mPERIODOS As CLS_PERIODO = mPERIODO

                ' Zeroing first means the later add to PGR1 never picks up whatever Total held
                ' before this call.
                .Item("27E").Total = 0

                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "AYUDA POR DEFUNCION"
    ''' <summary>
    ''' Same steps as the 27E method, applied to concept 28: reset, Cap1 if captured, added to PGR1,
    ''' fully gravado.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mPERIODOS As CLS_PERIODO = mPERIODO

                .Item("28").Total = 0

                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "BONO"
    ''' <summary>
    ''' Same steps as the 27E method, applied to concept 29.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mPERIODOS As CLS_PERIODO = mPERIODO

                .Item("29").Total = 0

                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "BONO POR PRODUCTIVIDAD"
    ''' <summary>
    ''' Same steps as the 27E method, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mPERIODOS As CLS_PERIODO = mPERIODO

                .Item("29B").Total = 0

                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "OTRAS PERCEPCIONES"
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado and without
    ''' resetting first. If all three are zero, Total keeps the value it already had, and that value
    ''' is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AGUINALDO"
    ''' <summary>
    ''' Computes the aguinaldo amount, then caps its exempt part at thirty zone minimum wages less
    ''' the exemption already accumulated for the year in mANUALES entry EX30. The exempt part goes
    ''' to EX30 and the taxed excess to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vMONTO_EXENTO As Double
            With mCONCEPTOS

                ' When captured, Cap1 is a count of days paid at SueldoDiario and Cap2 is a fixed
                ' amount. For example, Cap1 = 15 with SueldoDiario 200 gives 3000. When not
                ' captured, Cap1 is still used as days.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' Remaining yearly exemption. Example: zone minimum 100 gives 3000. With 1000
                ' already accumulated this leaves 2000, so a Total of 2500 splits into 2000 exempt
                ' and 500 gravado, and PGR2 gains 500.
                vMONTO_EXENTO = gPARAMS02.SalarioMinimoZona * 30
                ' The values are compared as text, so two Doubles that print the same count as
                ' equal even if their low bits differ, and the remainder becomes exactly 0.
                If CStr(vMONTO_EXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    vMONTO_EXENTO = 0
                Else
                    vMONTO_EXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' A used-up or negative remainder becomes 0.01 rather than 0. The split below then
                ' gives at most one cent of exemption.
                vMONTO_EXENTO = IIf(vMONTO_EXENTO <= 0, 0.01, vMONTO_EXENTO)

                ' Equal amounts fall into the else branch, where the whole Total is exempt and
                ' PGR2 gains 0.
                If .Item("30").Total > vMONTO_EXENTO Then

                    .Item("EX30").Total = vMONTO_EXENTO
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = vMONTO_EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Payroll-run version of the aguinaldo. It either splits a captured amount or accrues the
    ''' proportional aguinaldo for the days in this period from the worker type's table of days. It
    ''' writes 30 and EX30 but does not add to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOS As CLS_PERIODO = mPERIODO
                Dim MON_EXTRA As Double
                Dim MON_EXTRA_ADMINIS As Integer
                Dim DIAS_AGUINALDO As Integer
                Dim ANTIGUEDAD As Integer
                Dim DIAS_PERIODO As Integer
                Dim ROWS_TIPOSINTEGRAC() As Data.DataRow

                Dim vSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoZona
                Dim vMONTO_EXENTO As Double = vSALARIO_MINIMO * 30

                ' The number of days in the calendar month of the period's start date. It only
                ' matters when it is 31, for the extra day below.
                DIAS_PERIODO = System.DateTime.DaysInMonth(Year(mPERIODOS.FechaInicial), Month(mPERIODOS.FechaInicial))

                If .Item("30").Capturado Then
                    ' A captured amount comes from Cap1 alone, and its exemption is the full
                    ' thirty minimum wages, without subtracting the annual accumulation.
                    .Item("30").Total = .Item("30").Cap1

                    If vMONTO_EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = vMONTO_EXENTO
                        .Item("30").Gravado = .Item("30").Total - vMONTO_EXENTO
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                Else
                    MON_EXTRA_ADMINIS = 0
                    ' One extra day is added only for 31-day months in a period whose Categoria
                    ' starts with "Q" and which IsMesFin, for a worker whose type starts with "C",
                    ' and only when PagoConfianza is set. VB's And evaluates every operand, even
                    ' when an earlier one is already false.
                    If DIAS_PERIODO = 31 And (Mid(mPERIODOS.Categoria, 1, 1) = "Q" And mPERIODOS.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim(), 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                        MON_EXTRA_ADMINIS = 1
                    End If

                    ' Completed years of service. The +1 makes the first year look up antiguedad
                    ' 1. Someone hired in December with the period ending the next January gets 1.
                    ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Doubling any single quote keeps the worker type inside the filter's string
                    ' literal. Seniority is compared as quoted text, so it must match the stored
                    ' antiguedad value exactly.
                    ROWS_TIPOSINTEGRAC = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & ANTIGUEDAD & "'")

                    ' If no row matches, MON_EXTRA keeps its default of 0, so Cap1 and Total both
                    ' become 0.
                    If ROWS_TIPOSINTEGRAC.Length > 0 Then
                        DIAS_AGUINALDO = ROWS_TIPOSINTEGRAC(0)("dias_aguinaldo")
                        ' Both operands are Integer, but VB's / is floating division. For example,
                        ' 15 days gives a factor of about 0.041096.
                        MON_EXTRA = DIAS_AGUINALDO / 365
                    End If

                    ' Cap1 is overwritten with the factor, so afterwards it holds a fraction of a
                    ' day rather than a captured amount.
                    .Item("30").Cap1 = MON_EXTRA
                    ' Example: factor 0.041096 times (DNOM 15 + DPEND 0 + 1 extra day) times
                    ' SueldoDiario 200 gives about 131.51, all exempt because that is below thirty
                    ' minimum wages.
                    .Item("30").Total = MON_EXTRA * (.Item("DNOM").Total + .Item("DPEND").Total + MON_EXTRA_ADMINIS) * mTRAB.SueldoDiario

                    If vMONTO_EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = vMONTO_EXENTO
                        .Item("30").Gravado = .Item("30").Total - vMONTO_EXENTO
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

#Region "PTU PAGO"
    ''' <summary>
    ''' Profit-sharing payment whose exemption is fifteen times the value GetSalarioMinimo_ returns
    ''' for this worker and period. The taxed excess goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOS As CLS_PERIODO = mPERIODO
                Dim vMONTO_EXENTO As Double

                ' When the concept is not captured, Total is neither reset nor computed, so the
                ' split below works on whatever Total already holds.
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

                vMONTO_EXENTO = GetSalarioMinimo_(mTRAB, mPERIODOS) * 15

                ' Example: a minimum of 100 gives an exemption of 1500. A Total of 2000 then has
                ' 1500 exempt and 500 gravado, and PGR2 gains 500.
                If .Item("31").Total > vMONTO_EXENTO Then

                    .Item("EX31").Total = vMONTO_EXENTO
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = vMONTO_EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "GRATIFICACION ESPECIAL"
    ''' <summary>
    ''' Without capture, Total keeps its previous value, which is still added to PGR1 and treated as
    ''' fully gravado.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "GRATIFICACION RETIRO"
    ''' <summary>
    ''' Takes Cap1, else Cap2, else 0 when captured. Unlike the other fixed concepts it is added to
    ''' PGR2, and it is fully gravado.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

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

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PREMIOS PUNTUALIDAD Y ASISTENCIA"
    ''' <summary>
    ''' Punctuality bonus for concept 40. It uses the captured amount when present, otherwise a
    ''' formula chosen by the worker's CategoriaFactor and the configured parameters. It is fully
    ''' gravado and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            Dim mSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona
            Dim DIAS_NORMAL As Double = mCONCEPTOS.Item("DNOM").Total
            ' The ceiling is the DF minimum wage times the normal days. It applies only to
            ' computed amounts, never to captured ones.
            Dim mGravadoMaximo As Double = (mSalarioMinimoDf * DIAS_NORMAL)

            With mCONCEPTOS

                With .Item("40")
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
                        If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then

                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' For category "C", a positive Cp pays Cp minimum wages per day
                                ' worked (DVIG less DAUS). Example: minimum 100, Cp 0.1, DVIG 15,
                                ' DAUS 2 gives 10 × 13 = 130. Otherwise Cc is a flat amount.
                                .Total = (mSalarioMinimoDf * gPARAMS02.PremioPuntualidadCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If

                        Else

                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                ' For other categories, Sp works like Cp, and Sc is treated as a
                                ' fifteen-day amount prorated per day worked. If no parameter is
                                ' positive, Total keeps its previous value.
                                .Total = (mSalarioMinimoDf * gPARAMS02.PremioPuntualidadSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If

                        End If

                        'validar su maxima
                        If .Total >= mGravadoMaximo Then .Total = mGravadoMaximo

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Attendance and punctuality bonus for concept 40B. It is a fixed amount chosen by company,
    ''' branch and the prefix of the position code, and it is added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim DIAS_AUSENCIAS As Double


                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1

                Else
                    ' Absences net of DIAST, floored at 0. For example, DAUS 1 and DIAST 1 give 0,
                    ' so the bonus below is kept.
                    DIAS_AUSENCIAS = .Item("DAUS").Total - .Item("DIAST").Total
                    DIAS_AUSENCIAS = IIf(DIAS_AUSENCIAS < 0, 0, DIAS_AUSENCIAS)
                    ' The three company "001" rules test disjoint position prefixes ("188", "187",
                    ' "32"), so at most one of them sets the amount.
                    If mTRAB.ClaveCompania.Trim() = "001" And Mid(mTRAB.ClavePuesto.Trim(), 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If


                    If mTRAB.ClaveCompania.Trim() = "001" And Mid(mTRAB.ClavePuesto.Trim(), 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If mTRAB.ClaveCompania.Trim() = "001" And Mid(mTRAB.ClavePuesto.Trim(), 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' In company "001" those same positions lose the whole bonus for any net
                    ' absence. The company "005" branch "012" rule below does not check absences.
                    If mTRAB.ClaveCompania.Trim() = "001" And (Mid(mTRAB.ClavePuesto.Trim(), 1, 3) = "188" Or Mid(mTRAB.ClavePuesto.Trim(), 1, 2) = "32" Or Mid(mTRAB.ClavePuesto.Trim(), 1, 3) = "187") Then
                        If DIAS_AUSENCIAS > 0 Then
                            .Item("40B").Total = 0
                        End If


                    End If

                    ' A worker matching none of these rules keeps the Total held before this call,
                    ' and that value is then added to PGR1.
                    If mTRAB.ClaveCompania.Trim() = "005" And mTRAB.ClaveSucursal.Trim() = "012" And Mid(mTRAB.ClavePuesto.Trim(), 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If


                End If

                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus for concept 41, built like the punctuality bonus: captured amounts first,
    ''' then a per-category formula, then the same DF-minimum-times-DNOM ceiling, fully gravado and
    ''' not added to an accumulator.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim DIAS_NOM As Double
            Dim mSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            Dim mSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona
            DIAS_NOM = mCONCEPTOS.Item("DNOM").Total
            Dim mGravadoMaximo As Double = (mSalarioMinimoDf * DIAS_NOM)

            With mCONCEPTOS

                With .Item("41")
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
                        If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then

                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = (mSalarioMinimoDf * gPARAMS02.PremioAsistenciaCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc

                            End If

                        Else
                            ' For non-"C" categories this method tries Sc before Sp, while the
                            ' punctuality method tries Sp first. When both are positive, Sc
                            ' decides: for example, Sc 150 with 13 days worked gives 10 × 13 =
                            ' 130.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = (mSalarioMinimoDf * gPARAMS02.PremioAsistenciaSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If

                        End If

                        'validar su maxima
                        If .Total >= mGravadoMaximo Then .Total = mGravadoMaximo

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function
#End Region

End Class
