' Computes payroll perception concepts for one worker and period by reading and writing items of a
' concept collection keyed by string codes. Each method sets an item's Total, either from captured
' values (Cap1, Cap2, Cap3) or from a formula, and then splits it into Exento and Gravado so that
' Gravado = Total − Exento. Most methods also add the taxed part to a shared accumulator item,
' PGR1 or PGR2, with +=, so calling a method twice in one run adds its amount twice. Exemption
' limits come from gPARAMS02 (daily UMA or minimum wage times a number of days), and the aguinaldo
' limits are also reduced by the yearly amount held in mANUALES. Each method catches its own
' errors and shows them in a message box prefixed with the method name.
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_SFN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is copied from Cap1 only when the concept is captured; otherwise the Total already on
    ''' the item is kept and still added to PGR1. The whole amount is taxed: Exento 0, Gravado =
    ''' Total.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            ' The steps after a failing line are skipped, so the item can be left with a new Total
            ' but old Exento and Gravado, and PGR1 may already have been increased.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is zeroed first, so an uncaptured 27D adds nothing to PGR1. A captured Cap1 of 500
    ''' gives Total 500, PGR1 +500, Exento 0, Gravado 500.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("27D").Total = 0
                If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset, capture and fully-taxed pattern as p_27D_AYUDA_TRANSPORTE_, applied to item 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("27E").Total = 0
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset, capture and fully-taxed pattern, applied to item 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("28").Total = 0
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset, capture and fully-taxed pattern, applied to item 29. p_29_OTRAS_PERCEPCIONES_
    ''' also writes item 29 and adds it to PGR1, so running both in one calculation adds 29 to PGR1
    ''' twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset, capture and fully-taxed pattern, applied to item 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("29B").Total = 0
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not checked here. The first non-zero value among Cap1, Cap2 and Cap3 becomes
    ''' Total. If all three are zero, Total keeps its previous value, and that value is still added
    ''' to PGR1 and fully taxed.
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
                'Gravamos de manera predeterminada
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo computed from captured days or a captured amount. Its exemption is 30 days of UMA
    ''' or minimum wage, less what the year has already exempted (EX30 in mANUALES) and never below
    ''' zero. The amount above the exemption goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'BASE 30 DÍAS
            If mCONCEPTOS.Item("30").Capturado Then
                ' When captured, a non-zero Cap1 counts days of daily salary: Cap1 15 with
                ' SueldoDiario 400 gives Total 6000. Otherwise Cap2 is taken as a ready amount,
                ' and zero is used when both are zero.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as a day count, so the days must already
                ' be on the item.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            'ASIGNAMOS EL EXENTO VARIABLE
            Dim mEXENTO_AGUINALDO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' SI A LO QUE TIENE DE EXENTO ES IGUAL AL EXENTO ANUAL NO HACE REFERENCIA
            If CStr(mEXENTO_AGUINALDO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                ' The check compares the string forms of the two doubles. When the yearly exempt
                ' amount equals the full 30-day limit, no exemption is left for this payment.
                mEXENTO_AGUINALDO = 0
            Else
                ' With a UMA of 100 the limit is 3000. An accumulated 1000 leaves 2000. An
                ' accumulated 3500 gives −500, which the next step clamps to 0.
                mEXENTO_AGUINALDO = mEXENTO_AGUINALDO - mANUALES.Item("EX30").AcumuladoAnual
            End If
            'EL EXENTO VARIABLE DEBE SER MAYOR CERO EN CASO DE SER NEGATIVO ES CERO
            mEXENTO_AGUINALDO = IIf(mEXENTO_AGUINALDO <= 0, 0, mEXENTO_AGUINALDO)
            ' SI LO QUE SE PAGO POR UN CONCEPTO ES MENOR AL VARIABLE EXENTO SE PONE TODO COMO EXENTO SI NO SE HACE PARCIAL
            If mCONCEPTOS.Item("30").Total > mEXENTO_AGUINALDO Then
                ' The payment exceeds the remaining exemption, so only that part is exempt. Total
                ' 6000 with an exemption of 2000 gives EX30 2000, PGR2 +4000, Exento 2000 and
                ' Gravado 4000.
                mCONCEPTOS.Item("EX30").Total = mEXENTO_AGUINALDO
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mEXENTO_AGUINALDO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The payment fits inside the exemption, so all of it is exempt, PGR2 grows by
                ' zero and Gravado is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional aguinaldo for a payroll period, based on seniority days from
    ''' dbTIPOSINTEGRACION. It sets Exento, Gravado and EX30 the same way as p_30_AGUINALDO_, but
    ''' does not add the taxed part to PGR2. Here a captured Cap1 is an amount, not a number of
    ''' days.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mDias_Del_Mes As Integer
                Dim mAgregarDias As Integer
                Dim mAntiguedad As Integer
                Dim mDiasAguinaldo() As DataRow
                Dim mDias_Aguinaldo As Integer
                Dim mFactor_Aguinaldo As Double
                ' The exemption is 30 daily UMA or minimum wages. As in p_30_AGUINALDO_, it
                ' is reduced by the yearly amount in mANUALES and never goes below zero.
                Dim mEXENTO_AGUINALDO As Double = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30 - mANUALES.Item("EX30").AcumuladoAnual
                ' The exemption is clamped to zero so that a year already past its limit cannot
                ' make Exento negative.
                If mEXENTO_AGUINALDO < 0 Then mEXENTO_AGUINALDO = 0
                ' The length of the month of the period's start date is used only to decide
                ' whether to add the extra 31st day below.
                mDias_Del_Mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                If .Item("30").Capturado Then
                    ' Exento is the smaller of Total and the remaining exemption. When they are
                    ' equal, the else branch gives the same split.
                    .Item("30").Total = .Item("30").Cap1
                    If mEXENTO_AGUINALDO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO_AGUINALDO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO_AGUINALDO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    ' One extra day is paid only when all of these hold: the month has 31 days,
                    ' the period category starts with Q, the period ends a month, the worker type
                    ' starts with C, and PagoConfianza is set.
                    mAgregarDias = 0
                    If mDias_Del_Mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mAgregarDias = 1
                    ' DateDiff by year counts calendar-year boundaries crossed, not full years
                    ' worked. A worker hired in December and paid the following January gets 1 + 1
                    ' = 2.
                    mAntiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
                    ' Rows are matched on the trimmed worker type, with single quotes doubled for
                    ' the filter expression, and on the seniority number compared as text.
                    mDiasAguinaldo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                    ' When no row matches, mFactor_Aguinaldo keeps its default of zero, so Total
                    ' becomes 0 and nothing is exempt or taxed.
                    If mDiasAguinaldo.Length > 0 Then
                        mDias_Aguinaldo = CInt(mDiasAguinaldo(0).Item("dias_aguinaldo"))
                        ' With 15 aguinaldo days the factor is 15 / 365 ≈ 0.0411, the aguinaldo
                        ' earned per day worked.
                        mFactor_Aguinaldo = mDias_Aguinaldo / 365
                    End If
                    ' The computed factor replaces whatever Cap1 held, so after this run Cap1
                    ' carries the factor rather than a captured value.
                    .Item("30").Cap1 = mFactor_Aguinaldo
                    ' Days are DNOM + DPEND + the optional extra day. A factor of 15/365, 15 + 0 +
                    ' 1 days and a SueldoDiario of 365 give 15/365 × 16 × 365 = 240.
                    .Item("30").Total = mFactor_Aguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + mAgregarDias) * mTRABAJADOR.SueldoDiario

                    ' The split is the same as in the captured branch, and EX30 receives the
                    ' exempt part.
                    If mEXENTO_AGUINALDO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO_AGUINALDO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO_AGUINALDO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PTU payment. The exemption is 15 days of UMA or minimum wage and is not reduced by any
    ''' yearly amount, since no annual collection is passed in.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEXENTO_PTU As Double
            With mCONCEPTOS
                'DETERMINAMOS EL TOTAL DEL CONCEPTO DE NOMINA  SEGÚN EL CAPTURADO POR EL USUARIO 
                If .Item("31").Capturado Then
                    ' The first non-zero captured value wins and all zeros give 0. When the
                    ' concept is not captured, the existing Total is used as it is.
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
                ' Asignamos el exento de acuerdo al anexo uma
                mEXENTO_PTU = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                'Si lo que se pago  fue mayor al exento variable  se le asigna el exento variable a la clave de exento respectivo
                If .Item("31").Total > mEXENTO_PTU Then
                    ' With a UMA of 100 the exemption is 1500. A Total of 2000 gives EX31 1500,
                    ' PGR2 +500, Exento 1500 and Gravado 500.
                    .Item("EX31").Total = mEXENTO_PTU
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mEXENTO_PTU
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' At or below the exemption the whole payment is exempt and PGR2 grows by
                    ' zero.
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

    ''' <summary>
    ''' Same pattern as p_27B_AYUDA_GASOLINA_: an uncaptured Total is kept, and the amount is fully
    ''' taxed into PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value takes Cap1, then Cap2, then zero, and is fully taxed. Unlike the other
    ''' fully taxed concepts here, it is added to PGR2 rather than PGR1.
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

    ''' <summary>
    ''' Punctuality bonus. It is either captured or computed from gPARAMS02 rates by worker
    ''' category, and a computed value is capped. It is fully taxed but not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                ' The daily base is UMA only when AplicaUma is exactly "SI"; any other value uses
                ' the minimum wage.
                Dim uma_diario As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim sdi_uma As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim sdi As Double = mCONCEPTOS.Item("DNOM").Total
                ' The cap is the daily base times DNOM: a base of 100 with DNOM 15 gives 1500.
                Dim IMSS As Double = uma_diario * sdi
                With mCONCEPTOS.Item("40")
                    'DETERMINAMOS EL TOTAL DEL CONCEPTO DE NOMINA  SEGÚN EL CAPTURADO POR EL USUARIO 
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
                        ' For category C, a positive Cp rate pays base × rate × days (DVIG −
                        ' DAUS), and otherwise Cc is a fixed amount. When neither parameter is
                        ' positive, Total keeps its previous value.
                        If (mTRABAJADOR.CategoriaFactor.Trim = "C") Then
                            If (gPARAMS02.PremioPuntualidadCp > 0) Then
                                .Total = uma_diario * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf (gPARAMS02.PremioPuntualidadCc > 0) Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            ' For other categories, Sp is a rate on the daily base. Sc is treated
                            ' as an amount for 15 days and prorated: Sc 300 with DVIG 15 and DAUS
                            ' 1 gives 20 × 14 = 280.
                            If (gPARAMS02.PremioPuntualidadSp > 0) Then
                                .Total = uma_diario * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf (gPARAMS02.PremioPuntualidadSc > 0) Then
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' The cap applies only to computed amounts. Captured values are never
                        ' capped.
                        If (.Total >= IMSS) Then
                            .Total = IMSS
                        End If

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
    ''' Attendance-based punctuality bonus. It is either captured from Cap1 or set to fixed amounts
    ''' chosen by company, branch and position-code prefixes, and is fully taxed into PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mDifAusDia As Double
                'DETERMINAMOS EL TOTAL DEL CONCEPTO DE NOMINA  SEGÚN EL CAPTURADO POR EL USUARIO 
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Only absences beyond DIAST count; the difference is clamped at zero. DAUS 3
                    ' with DIAST 1 gives 2, which removes the bonus below.
                    mDifAusDia = .Item("DAUS").Total - .Item("DIAST").Total
                    mDifAusDia = IIf(mDifAusDia < 0, 0, mDifAusDia)
                    ' The checks run in order and later ones overwrite Total. When no rule
                    ' matches, Total keeps its previous value, which is still added to PGR1.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then '188
                        mCONCEPTOS.Item("40B").Total = 300.0
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        mCONCEPTOS.Item("40B").Total = 200.0
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        mCONCEPTOS.Item("40B").Total = 200.0
                    End If
                    ' This check runs after the amounts are set for the same company-001 position
                    ' groups, so any remaining absence zeroes the bonus for them.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If mDifAusDia > 0 Then mCONCEPTOS.Item("40B").Total = 0.0
                    End If
                    ' This rule is independent of absences: it sets 100 whether or not mDifAusDia
                    ' is positive.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        mCONCEPTOS.Item("40B").Total = 100.0
                    End If
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus with the same structure, cap and tax handling as p_40_PremioPuntualidad,
    ''' using the Asistencia parameters. In the non-C branch the prorated Sc amount is checked
    ''' before the Sp rate, so Sc wins when both are positive.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim uma_diario As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim sdi_uma As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim sdi As Double = mCONCEPTOS.Item("DNOM").Total
                Dim IMSS As Double = uma_diario * sdi
                With mCONCEPTOS.Item("41")
                    'DETERMINAMOS EL TOTAL DEL CONCEPTO DE NOMINA  SEGÚN EL CAPTURADO POR EL USUARIO 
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
                        If (mTRABAJADOR.CategoriaFactor.Trim = "C") Then
                            If (gPARAMS02.PremioAsistenciaCp > 0) Then
                                .Total = uma_diario * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf (gPARAMS02.PremioAsistenciaCc > 0) Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            If (gPARAMS02.PremioAsistenciaSc > 0) Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf (gPARAMS02.PremioAsistenciaSp > 0) Then
                                .Total = uma_diario * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If


                        ' As in the punctuality bonus, only computed amounts are capped at the
                        ' daily base times DNOM; captured values pass through unchanged.
                        If (.Total >= IMSS) Then
                            .Total = IMSS
                        End If

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
