' Computes payroll concept amounts for one worker by reading the captured values Cap1, Cap2 and
' Cap3 of items in a concept collection keyed by code, and writing Total, Exento and Gravado back
' into those same items. Most methods also add into shared accumulator items (PGR1, PGR2, PGR3,
' EXEN) with +=, and nothing here resets them, so calling a method twice on the same collection
' adds its amount twice. Several methods read the totals of other items ("DVIG", "DVAC", "01",
' "02", "79"), so those must be computed before them. The capped methods limit the exempt part to
' a multiple of MOD_FUNCIONES.GetSalarioMinimo_ and put only the excess into an accumulator. Every
' method shows any exception in a message box and then returns normally, so items written before
' the failure keep their new values.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_PROCLIB


Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total becomes the first nonzero of Cap1, Cap2 and Cap3, in that order; for example Cap1=0,
    ''' Cap2=250, Cap3=100 gives 250. If all three are zero, Total keeps whatever value it already
    ''' had. The whole Total is then added to PGR1 and treated as taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim v As CLS_COLLECTION_CONCEPTOS
        Try
            v = mCONCEPTOS

            If v.Item("22").Cap1 <> 0 Then
                v.Item("22").Total = v.Item("22").Cap1
            ElseIf v.Item("22").Cap2 <> 0 Then
                v.Item("22").Total = v.Item("22").Cap2
            ElseIf v.Item("22").Cap3 <> 0 Then
                v.Item("22").Total = v.Item("22").Cap3
            End If

            ' PGR1 is a running sum shared with other concepts in this class, so this must run
            ' exactly once per calculation of the collection.
            v.Item("PGR1").Total += v.Item("22").Total


            ' With Exento fixed at zero, Gravado always equals Total for this concept.
            v.Item("22").Exento = 0
            v.Item("22").Gravado = v.Item("22").Total - v.Item("22").Exento
        Catch ex As Exception
            ' Any missing key or other error ends up here, after which the caller continues with
            ' the collection partly updated.
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same priority rule as p_22_PREMIOxPRODUCTIVIDAD_, except that a Cap1 value is prorated by
    ''' the Total of "DVIG" over 7: Cap1=700 with DVIG Total 14 gives 700 / 7 * 14 = 1400. "DVIG"
    ''' must therefore already hold its Total when this runs.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Try
            v = mCONCEPTOS

            If v.Item("23").Cap1 <> 0 Then
                v.Item("23").Total = v.Item("23").Cap1 / 7 * v.Item("DVIG").Total
            ElseIf v.Item("23").Cap2 <> 0 Then
                v.Item("23").Total = v.Item("23").Cap2
            ElseIf v.Item("23").Cap3 <> 0 Then
                v.Item("23").Total = v.Item("23").Cap3
            End If

            v.Item("PGR1").Total += v.Item("23").Total


            v.Item("23").Exento = 0
            v.Item("23").Gravado = v.Item("23").Total - v.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same first-nonzero rule over Cap1, Cap2 and Cap3 for item "24", with an unchanged Total when
    ''' all are zero, the full amount added to PGR1 and no exempt part.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Try
            v = mCONCEPTOS

            If v.Item("24").Cap1 <> 0 Then
                v.Item("24").Total = v.Item("24").Cap1
            ElseIf v.Item("24").Cap2 <> 0 Then
                v.Item("24").Total = v.Item("24").Cap2
            ElseIf v.Item("24").Cap3 <> 0 Then
                v.Item("24").Total = v.Item("24").Cap3
            End If
            v.Item("PGR1").Total += v.Item("24").Total


            v.Item("24").Exento = 0
            v.Item("24").Gravado = v.Item("24").Total - v.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same first-nonzero rule for item "24A"; the result goes wholly into PGR1 and wholly into
    ''' Gravado.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Try
            v = mCONCEPTOS
            If v.Item("24A").Cap1 <> 0 Then
                v.Item("24A").Total = v.Item("24A").Cap1
            ElseIf v.Item("24A").Cap2 <> 0 Then
                v.Item("24A").Total = v.Item("24A").Cap2
            ElseIf v.Item("24A").Cap3 <> 0 Then
                v.Item("24A").Total = v.Item("24A").Cap3
            End If

            v.Item("PGR1").Total += v.Item("24A").Total

            v.Item("24A").Exento = 0
            v.Item("24A").Gravado = v.Item("24A").Total - v.Item("24A").Exento
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule for item "27", accumulated into PGR1 and fully taxable.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Try
            v = mCONCEPTOS
            If v.Item("27").Cap1 <> 0 Then
                v.Item("27").Total = v.Item("27").Cap1
            ElseIf v.Item("27").Cap2 <> 0 Then
                v.Item("27").Total = v.Item("27").Cap2
            ElseIf v.Item("27").Cap3 <> 0 Then
                v.Item("27").Total = v.Item("27").Cap3
            End If

            v.Item("PGR1").Total += v.Item("27").Total

            v.Item("27").Exento = 0
            v.Item("27").Gravado = v.Item("27").Total - v.Item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule for item "29", accumulated into PGR1 and fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Try
            v = mCONCEPTOS

            If v.Item("29").Cap1 <> 0 Then
                v.Item("29").Total = v.Item("29").Cap1
            ElseIf v.Item("29").Cap2 <> 0 Then
                v.Item("29").Total = v.Item("29").Cap2
            ElseIf v.Item("29").Cap3 <> 0 Then
                v.Item("29").Total = v.Item("29").Cap3
            End If

            v.Item("PGR1").Total += v.Item("29").Total

            v.Item("29").Exento = 0
            v.Item("29").Gravado = v.Item("29").Total - v.Item("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap1 is read as a count of days and multiplied by SueldoDiario,
    ''' Cap2 is read as a direct amount, and otherwise Total is zero. When not captured, Cap1 times
    ''' SueldoDiario is used as well. The amount is then split into an exempt part, capped for the
    ''' year, and a taxable part.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mExento As Double
        Try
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

            ' Exempt limit is 30 times the GetSalarioMinimo_ value, less what "EX30" already
            ' accumulated in the annual collection. For example, a value of 200 gives 6000, and
            ' with 1000 accumulated the limit is 5000.
            mExento = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mExento -= mANUALES.Item("EX30").AcumuladoAnual
            ' Floors the remaining limit at zero once earlier payments in the year have used it
            ' up, so the exempt part is never negative.
            mExento = IIf(mExento < 0, 0, mExento)

            ' Continuing the example with a limit of 5000: a Total of 8000 sets EX30 and Exento to
            ' 5000 and adds 3000 to PGR2. A Total of 4000 takes the other branch, where all of it
            ' is exempt and PGR2 gains 0.
            If mCONCEPTOS.Item("30").Total > mExento Then
                mCONCEPTOS.Item("EX30").Total = mExento
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant of p_30_AGUINALDO_ in which a captured Cap1 is taken as an amount, not as days. When
    ''' not captured, it prorates the annual entitlement over days worked in the leaving year and
    ''' writes the resulting day count into Cap1. The exempt split is the same as in
    ''' p_30_AGUINALDO_.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Dim mDias As Integer
        Dim mDiasTrabajados As Integer
        Dim dtAusentismos As DataTable
        Dim mFactor As Double
        Dim mFechaInicio As Date
        Dim mFaltas As Integer
        Dim p As CLS_PERIODO
        Dim mImporte As Double
        Dim mRows() As DataRow
        Dim mFiltro As String
        Dim t As CLS_TRABAJADOR
        Dim mExento As Double
        Try
            v = mCONCEPTOS
            t = mTRABAJADOR
            p = mPERIODO

            If v.Item("30").Capturado Then
                If v.Item("30").Cap1 <> 0 Then
                    v.Item("30").Total = v.Item("30").Cap1
                ElseIf v.Item("30").Cap2 <> 0 Then
                    v.Item("30").Total = v.Item("30").Cap2
                Else
                    v.Item("30").Total = 0
                End If
            Else
                ' The window starts on 1 January of the leaving year. A hire date on or after this
                ' date replaces it.
                mFechaInicio = New Date(t.FechaBaja.Year, 1, 1)
                If t.FechaIngreso >= mFechaInicio Then
                    mFechaInicio = t.FechaIngreso
                End If

                ' Only absence rows dated inside the window, both ends inclusive, and typed F, P,
                ' X or S reduce the days. With no table, mFaltas stays at zero.
                dtAusentismos = t.GetAusentismos()
                If Not dtAusentismos Is Nothing Then
                    mFiltro = "(fecha_ausentismo>=#" + Format(mFechaInicio, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(t.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    mRows = dtAusentismos.Select(mFiltro)
                    mFaltas = mRows.Length
                End If

                ' DateDiff counts day boundaries, so the +1 below makes the leaving day inclusive.
                ' Worked case: 1 Jan to 31 Mar of a non-leap year gives 89, minus 4 absences gives
                ' 85, plus 1 gives 86.
                mDiasTrabajados = CInt(DateDiff(DateInterval.Day, mFechaInicio, t.FechaBaja))
                mDiasTrabajados = mDiasTrabajados - mFaltas
                ' If the hire date is after the leaving date, the window is inverted and days are
                ' forced to zero, discarding the subtraction above.
                If t.FechaBaja >= mFechaInicio Then
                    mDiasTrabajados = mDiasTrabajados + 1
                Else
                    mDiasTrabajados = 0
                End If

                ' Continuing the example: PrestacionAguinaldo 15 gives a factor of 15 / 365 =
                ' 0.0410959. Times 86 days that is 3.534, stored in Cap1, and with SueldoDiario
                ' 300 the Total is 1060.27.
                mFactor = t.PrestacionAguinaldo / 365
                mDias = mDiasTrabajados
                mImporte = mFactor * mDias * t.SueldoDiario
                v.Item("30").Cap1 = mFactor * mDias
                v.Item("30").Total = mImporte
            End If

            ' Same annual exempt cap as p_30_AGUINALDO_: 30 times the GetSalarioMinimo_ value,
            ' less the "EX30" annual accumulation, floored at zero.
            mExento = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mExento -= mANUALES.Item("EX30").AcumuladoAnual
            mExento = IIf(mExento < 0, 0, mExento)

            If v.Item("30").Total > mExento Then
                v.Item("EX30").Total = mExento
                v.Item("PGR2").Total += (v.Item("30").Total - v.Item("EX30").Total)
                v.Item("30").Exento = mExento
                v.Item("30").Gravado = v.Item("30").Total - v.Item("30").Exento
            Else
                v.Item("EX30").Total = v.Item("30").Total
                v.Item("PGR2").Total += (v.Item("30").Total - v.Item("EX30").Total)
                v.Item("30").Exento = v.Item("30").Total
                v.Item("30").Gravado = v.Item("30").Total - v.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is recalculated only when the item is captured, using the first nonzero of Cap1, Cap2
    ''' and Cap3, or zero if all are zero. Otherwise the preset Total is used. The exempt cap is 15
    ''' times the GetSalarioMinimo_ value with no annual deduction, and the taxable excess goes to
    ''' PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Dim p As CLS_PERIODO
        Dim t As CLS_TRABAJADORc
        Dim mExento As Double
        Try
            t = mTRABAJADOR
            p = mPERIODO
            v = mCONCEPTOS

            If v.Item("31").Capturado Then
                If v.Item("31").Cap1 <> 0 Then
                    v.Item("31").Total = v.Item("31").Cap1
                ElseIf v.Item("31").Cap2 <> 0 Then
                    v.Item("31").Total = v.Item("31").Cap2
                ElseIf v.Item("31").Cap3 <> 0 Then
                    v.Item("31").Total = v.Item("31").Cap3
                Else
                    v.Item("31").Total = 0
                End If
            End If

            ' For example, a value of 200 gives a cap of 3000. A Total of 5000 then sets EX31 to
            ' 3000 and adds 2000 to PGR3, while a Total of 2500 is wholly exempt.
            mExento = MOD_FUNCIONES.GetSalarioMinimo_(t, p) * 15

            If v.Item("31").Total > mExento Then
                v.Item("EX31").Total = mExento
                v.Item("PGR3").Total += (v.Item("31").Total - v.Item("EX31").Total)
                v.Item("31").Exento = mExento
                v.Item("31").Gravado = v.Item("31").Total - v.Item("31").Exento
            Else
                v.Item("EX31").Total = v.Item("31").Total
                v.Item("PGR3").Total += (v.Item("31").Total - v.Item("EX31").Total)
                v.Item("31").Exento = v.Item("31").Total
                v.Item("31").Gravado = v.Item("31").Total - v.Item("31").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-nonzero rule for item "31A", with Total unchanged when all captures are zero; the full
    ''' amount goes to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Try
            v = mCONCEPTOS

            If v.Item("31A").Cap1 <> 0 Then
                v.Item("31A").Total = v.Item("31A").Cap1
            ElseIf v.Item("31A").Cap2 <> 0 Then
                v.Item("31A").Total = v.Item("31A").Cap2
            ElseIf v.Item("31A").Cap3 <> 0 Then
                v.Item("31A").Total = v.Item("31A").Cap3
            End If

            v.Item("PGR1").Total += v.Item("31A").Total

            v.Item("31A").Exento = 0
            v.Item("31A").Gravado = v.Item("31A").Total - v.Item("31A").Exento
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-nonzero rule for item "31B", with Total unchanged when all captures are zero; the full
    ''' amount goes to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Try
            v = mCONCEPTOS

            If v.Item("31B").Cap1 <> 0 Then
                v.Item("31B").Total = v.Item("31B").Cap1
            ElseIf v.Item("31B").Cap2 <> 0 Then
                v.Item("31B").Total = v.Item("31B").Cap2
            ElseIf v.Item("31B").Cap3 <> 0 Then
                v.Item("31B").Total = v.Item("31B").Cap3
            End If

            v.Item("PGR1").Total += v.Item("31B").Total

            v.Item("31B").Exento = 0
            v.Item("31B").Gravado = v.Item("31B").Total - v.Item("31B").Exento
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, only Cap1 and then Cap2 are considered, with zero if both are zero; Cap3 is
    ''' ignored. When not captured, the existing Total stands. Unlike the PGR1 concepts, the full
    ''' amount is added to PGR2, and v and mCONCEPTOS refer to the same collection.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Try
            v = mCONCEPTOS

            If mCONCEPTOS.Item("32B").Capturado Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else
                    mCONCEPTOS.Item("32B").Total = 0
                End If
            End If

            v.Item("PGR2").Total += v.Item("32B").Total

            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the period's absence rows of type 'R' between FechaInicial and FechaFinal inclusive,
    ''' staying at zero when there is no table. When captured, Cap1 is a daily rate applied to the
    ''' Cap1 of "DVIG" plus the Total of "DVAC", less one rate per counted row. When not captured, a
    ''' parameter percentage is applied to the sum of the "01" and "02" Totals.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dtAusentismos As DataTable
        Dim mRetardos As Integer
        Dim mConcepto As CLS_CONCEPTO
        Dim p As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mFiltro As String
        Dim t As CLS_TRABAJADOR
        Dim mBase As Double
        Try
            p = mPERIODO
            t = mTRABAJADOR

            dtAusentismos = t.GetAusentismos()
            If Not dtAusentismos Is Nothing Then
                mFiltro = "(fecha_ausentismo>=#" + Format(p.FechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(p.FechaFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('R'))"
                mRows = dtAusentismos.Select(mFiltro)
                mRetardos = mRows.Length
            End If

            mConcepto = mCONCEPTOS.Item("40")
            If mConcepto.Capturado Then
                ' Equivalent to Cap1 × (DVIG.Cap1 + DVAC.Total − mRetardos). For example, 20 × (14
                ' + 0 − 2) = 240. This value survives only when Cap1 is nonzero, because the
                ' branches below overwrite it.
                mConcepto.Total = mConcepto.Cap1 * (mCONCEPTOS.Item("DVIG").Cap1 + mCONCEPTOS.Item("DVAC").Total) - mRetardos * mConcepto.Cap1
                If mConcepto.Cap1 <> 0 Then
                    ' The Total of "79" is deducted only when Cap1 or Cap2 of "79" is nonzero, so
                    ' "79" must be calculated before this method.
                    If mCONCEPTOS.Item("79").Cap1 <> 0 Or mCONCEPTOS.Item("79").Cap2 <> 0 Then
                        mConcepto.Total -= mCONCEPTOS.Item("79").Total
                    End If
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                mBase = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                ' Only the first character of the trimmed worker type counts: "C" selects
                ' PremioPuntualidadCp, and anything else, including an empty type, selects
                ' PremioPuntualidadSp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" Then
                    mConcepto.Total = mBase * gPARAMS02.PremioPuntualidadCp
                Else
                    mConcepto.Total = mBase * gPARAMS02.PremioPuntualidadSp
                End If
            End If

            mConcepto.Exento = 0
            mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad but without any absence deduction. The "79"
    ''' deduction here depends on Cap2 or Cap3 of "79", not on Cap1 or Cap2. The non-captured path
    ''' uses PremioAsistenciaCp or PremioAsistenciaSp by the same "C" test.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO
        Dim mBase As Double
        Try
            mConcepto = mCONCEPTOS.Item("41")
            If mConcepto.Capturado Then
                mConcepto.Total = mConcepto.Cap1 * (mCONCEPTOS.Item("DVIG").Cap1 + mCONCEPTOS.Item("DVAC").Total)
                If mConcepto.Cap1 <> 0 Then
                    If mCONCEPTOS.Item("79").Cap2 <> 0 Or mCONCEPTOS.Item("79").Cap3 <> 0 Then
                        mConcepto.Total -= mCONCEPTOS.Item("79").Total
                    End If
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                mBase = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" Then
                    mConcepto.Total = mBase * gPARAMS02.PremioAsistenciaCp
                Else
                    mConcepto.Total = mBase * gPARAMS02.PremioAsistenciaSp
                End If
            End If

            mConcepto.Exento = 0
            mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is used as the amount, or zero when Cap1 is zero. In that case Exento,
    ''' Gravado, "EX42" and "EXEN" are left untouched. When not captured, the amount is a percentage
    ''' of daily salary over the days paid, limited by a ceiling, and the whole amount is exempt.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim v As CLS_COLLECTION_CONCEPTOS
        Dim mDiasPagados As Integer
        Dim mDiasPeriodo As Integer
        Dim mImporte As Double
        Dim mSalarioMinimo As Double
        Dim mPorcentaje As Double
        Dim mTope As Double
        Dim p As CLS_PERIODO
        Dim t As CLS_TRABAJADORc
        Try
            p = mPERIODO
            t = mTRABAJADOR
            v = mCONCEPTOS

            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                Else
                    mCONCEPTOS.Item("42").Total = 0
                End If
            Else
                mSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(t, p)
                ' Ceiling for one payment, equal to half of the GetSalarioMinimo_ value × 30.4166
                ' × 10 × 0.13. A value of 200 gives 200 × 30.4166 × 10 × 0.13 / 2 = 3954.158.
                mTope = mSalarioMinimo * 30.4166 * 10 * 0.13
                mTope /= 2
                mDiasPeriodo = p.Dias
                ' CInt rounds half to even, so a day sum of 14.5 becomes 14 and 15.5 becomes 16.
                mDiasPagados = CInt(v.Item("DVIG").Total + v.Item("DVAC").Total + v.Item("02").Total)

                ' This tests for "S" to pick FondoAhorroSp, whereas p_40 and p_41 test for "C";
                ' any other first character here selects FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                    mPorcentaje = gPARAMS02.FondoAhorroSp
                Else
                    mPorcentaje = gPARAMS02.FondoAhorroCp
                End If

                ' The full-period amount decides which formula applies. With p.Dias 15 and a
                ' percentage of 0.13, SueldoDiario 1000 gives 1950, which is within 3954.158, so
                ' the salary rate is paid per paid day. SueldoDiario 3000 gives 5850, so the
                ' ceiling is spread per period day instead, and 15 paid days yield 3954.158.
                mImporte = t.SueldoDiario * mDiasPeriodo * mPorcentaje
                If mImporte <= mTope Then
                    mImporte = t.SueldoDiario * mPorcentaje * mDiasPagados
                Else
                    mImporte = mTope / mDiasPeriodo * mDiasPagados
                End If

                v.Item("42").Total = mImporte
                v.Item("EX42").Total = mImporte
                ' Both "EX42" and "EXEN" receive the amount, because the whole of it is exempt;
                ' "EXEN" is a running sum like the PGR items.
                v.Item("EXEN").Total += v.Item("EX42").Total
                v.Item("42").Exento = mImporte
                v.Item("42").Gravado = v.Item("42").Total - v.Item("42").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total becomes the first nonzero capture, or zero if all are zero; otherwise
    ''' the preset Total stands. Exento and Gravado are both set to zero whatever the Total is, and
    ''' no accumulator is touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO
        Try
            mConcepto = mCONCEPTOS.Item("42A")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            End If

            mConcepto.Exento = 0
            mConcepto.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function


End Class
