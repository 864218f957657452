' Calculates payroll concepts for one worker, each read from the shared concept collection by its
' code. Most methods take the first nonzero captured value (Cap1, then Cap2, then Cap3) as the
' concept's Total, then split Total into Exento and Gravado. Taxable or exempt amounts are added
' with += to group concepts (PGR1, PGR2, PGR3, EXEN), so calling a method twice in one run adds
' its amount twice. Several methods read totals that other concepts produce ("01", "02", "DVIG",
' "DVAC", "54", "71"), so those must be calculated first. Errors are shown in a message box and
' swallowed, so the calculation continues with whatever state was already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.COM_SERVER
Imports System.Math
Imports LORVAVEX.ESPIRIT.ESP_NOMINA
Partial Public Class CLS_GARDARIO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "TOTAL PERCEPCIONES - ALFABETICO"
    ''' <summary>
    ''' Total is the first nonzero of Cap1, Cap2, Cap3. If all three are zero, Total keeps whatever
    ''' value it already held. The whole amount is added to PGR1 and is fully taxable. For example,
    ''' Cap1 = 0, Cap2 = 500 and Cap3 = 200 give Total 500, PGR1 += 500, Exento 0 and Gravado 500.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            ' The exception is only displayed. Any fields already written before the failure stay
            ' as they are, and the caller gets no signal of the failure.
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_24 for concept "24A". The first nonzero capture becomes Total, the whole
    ''' amount goes into PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept "27". It adds to PGR1 and is fully taxable, and Total is left
    ''' unchanged when no capture is nonzero.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept "29". It adds to PGR1 and is fully taxable.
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


#Region "TOTAL PERCEPCIONES PAGOS / PAGOS"

    ''' <summary>
    ''' Computes concept "30" and caps its exempt part. The limit is the minimum wage times 30, less
    ''' the exempt amount already accumulated this year in EX30, and never below zero. Only the
    ''' excess over the limit is taxable and added to PGR2. For example, a minimum wage of 200 gives
    ''' a limit of 6000. With 1000 already accumulated, the limit becomes 5000, and a Total of 8000
    ''' gives EX30 5000, PGR2 += 3000 and Gravado 3000.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO : AGUINALDO
        'PARAMETROS
        '   mTRABAJADOR: TRABAJADOR AL CUAL SE LES CALCULARA EL CONCEPTO.
        '   mPERIODO: PERIODO EN QUE SE CALCULA EL CONCEPTO.
        '   mCONCEPTOS: COLECCION DE CONCEPTOS.
        '   mANUALES: COLLECCION DE CONCEPTOS DEL LIBRO ANUAL DE CADA EJERCICIO.
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    ' In the captured path Cap1 is treated as a number of days and multiplied by
                    ' the daily wage, while Cap2 is taken as an amount.
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When nothing was captured, Cap1 must already hold the number of days; otherwise
                ' Total comes out as 0.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim lLIMITE As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            ' Subtracting the year's accumulated exemption keeps the combined exemption across
            ' periods within the single limit.
            lLIMITE = lLIMITE - mANUALES.Item("EX30").AcumuladoAnual

            ' The floor at zero stops a negative limit from turning the taxable part into more
            ' than Total.
            lLIMITE = IIf(lLIMITE < 0, 0, lLIMITE)

            If mCONCEPTOS.Item("30").Total > lLIMITE Then

                mCONCEPTOS.Item("EX30").Total = lLIMITE
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = lLIMITE
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            Else

                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' Here EX30 equals Total, so this adds zero to PGR2.
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Variant of concept "30" that prorates for a worker who is leaving. Unlike p_30, a captured
    ''' Cap1 is used as an amount, not as days. Uncaptured, it counts days from January 1 of the
    ''' leaving year (or from the hire date if later) through FechaBaja inclusive, less certain
    ''' absences. It then scales PrestacionAguinaldo/365 by that count and by the daily wage. The
    ''' exemption cap and PGR2 update are the same as in p_30.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRA As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO

                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    Dim nDIAS_FALTA As Integer
                    Dim nDIAS_INCAPACIDAD As Integer
                    Dim nDIAS_PROPORCION As Integer
                    Dim lBASE_CALCULO As Double

                    ' The year comes from the leaving date, so counting starts on January 1 of the
                    ' year in which the worker left.
                    Dim lFECHA_INICIO As Date = New Date(mTRA.FechaBaja.Year, 1, 1)
                    If mTRA.FechaIngreso >= lFECHA_INICIO Then lFECHA_INICIO = mTRA.FechaIngreso

                    ' If the worker has no absence table, nDIAS_FALTA stays 0 and no days are
                    ' deducted.
                    Dim rsFA As DataTable = mTRA.GetAusentismos
                    If Not rsFA Is Nothing Then
                        ' Both date bounds are inclusive, and dates use the #MM/dd/yyyy# literal
                        ' form that DataTable.Select expects. Only absence types F, P, X and S are
                        ' counted, and each matching row counts as one day.
                        Dim cWHERE As String = "(fecha_ausentismo>=#" & Format(lFECHA_INICIO, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRA.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Dim rowFA() As DataRow = rsFA.Select(cWHERE)
                        nDIAS_FALTA = rowFA.Length
                    End If

                    ' DateDiff by day does not count the end date; the +1 below adds it back.
                    nDIAS_INCAPACIDAD = DateDiff(DateInterval.Day, lFECHA_INICIO, mTRA.FechaBaja, vbSunday, FirstWeekOfYear.Jan1)
                    nDIAS_INCAPACIDAD = nDIAS_INCAPACIDAD - nDIAS_FALTA
                    ' The absence deduction happens before this check. When FechaBaja falls before
                    ' the start date (for example, a hire date after the leaving date), the count
                    ' is forced to 0 instead of going negative.
                    If mTRA.FechaBaja >= lFECHA_INICIO Then
                        nDIAS_INCAPACIDAD = nDIAS_INCAPACIDAD + 1
                    Else
                        nDIAS_INCAPACIDAD = 0
                    End If
                    Dim nPROPORCION As Double = mTRA.PrestacionAguinaldo / 365
                    nDIAS_PROPORCION = nDIAS_INCAPACIDAD
                    ' For example, with PrestacionAguinaldo 15, a start of January 1 and FechaBaja
                    ' March 31 in a non-leap year, DateDiff gives 89. Subtracting 4 absences gives
                    ' 85, and adding 1 gives 86. Then 15/365 × 86 ≈ 3.534 days, and at a daily
                    ' wage of 300 the Total is ≈ 1060.27.
                    lBASE_CALCULO = nPROPORCION * nDIAS_PROPORCION * mTRA.SueldoDiario

                    ' Cap1 is overwritten with the prorated number of days, so later readers of
                    ' Cap1 see days, not an amount.
                    .Item("30").Cap1 = nPROPORCION * nDIAS_PROPORCION
                    .Item("30").Total = lBASE_CALCULO
                End If

                ' Same exemption limit as p_30: minimum wage × 30, less the exemption accumulated
                ' this year, floored at zero.
                Dim lLIMITE As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                lLIMITE = lLIMITE - mANUALES.Item("EX30").AcumuladoAnual

                lLIMITE = IIf(lLIMITE < 0, 0, lLIMITE)

                If .Item("30").Total > lLIMITE Then

                    .Item("EX30").Total = lLIMITE
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = lLIMITE
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else

                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only the captured path sets Total; when nothing was captured, Total keeps its prior value.
    ''' The exempt limit is the minimum wage × 15, with no subtraction of annual accumulation and no
    ''' floor, and only the excess goes into PGR3. For example, a minimum wage of 200 gives a limit
    ''' of 3000, and a Total of 5000 gives EX31 3000, PGR3 += 2000 and Gravado 2000.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            With mCONCEPTOS

                If .Item("31").Capturado = True Then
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

                Dim lLIMITE As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRA, mPER) * 15

                If .Item("31").Total > lLIMITE Then

                    .Item("EX31").Total = lLIMITE
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = lLIMITE
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                Else

                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as p_24 for concept "31A": the first nonzero capture becomes Total, it is added
    ''' to PGR1, and it is fully taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern for concept "31B": it is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only Cap1 and Cap2 are consulted, and only when the concept is captured. Otherwise Total
    ''' keeps its prior value. The whole amount is added to PGR2 and is fully taxable, with no
    ''' exemption cap.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "TOTAL PERCEPCIONES FINALES / FIN DE AÑO"
    ''' <summary>
    ''' When not captured, the amount is a rate applied to the sum of the Totals of "01" and "02",
    ''' so those must be computed first. The rate depends on the first character of TipoTrabajador:
    ''' "C" uses the Cp rate, and anything else, including an empty string, uses the Sp rate. For
    ''' example, 3000 + 500 at a rate of 0.1 gives 350. The result is fully taxable and is not added
    ''' to any group total.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim rC As CLS_CONCEPTO = mCONCEPTOS.Item("40")
            If rC.Capturado = True Then
                If rC.Cap1 <> 0 Then
                    rC.Total = rC.Cap1
                ElseIf rC.Cap2 <> 0 Then
                    rC.Total = rC.Cap2
                ElseIf rC.Cap3 <> 0 Then
                    rC.Total = rC.Cap3
                Else
                    rC.Total = 0
                End If
            Else
                Dim mBASES As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total

                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    rC.Total = mBASES * gPARAMS02.PremioPuntualidadCp
                Else
                    rC.Total = mBASES * gPARAMS02.PremioPuntualidadSp
                End If
            End If
            rC.Exento = 0
            rC.Gravado = rC.Total - rC.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same calculation as p_40 with the attendance rates. It uses the base of "01" plus "02" and
    ''' the first character "C" to choose between the Cp and Sp rates, and the result is fully
    ''' taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim rC As CLS_CONCEPTO = mCONCEPTOS.Item("41")
            If rC.Capturado = True Then
                If rC.Cap1 <> 0 Then
                    rC.Total = rC.Cap1
                ElseIf rC.Cap2 <> 0 Then
                    rC.Total = rC.Cap2
                ElseIf rC.Cap3 <> 0 Then
                    rC.Total = rC.Cap3
                Else
                    rC.Total = 0
                End If
            Else
                Dim mBASES As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total

                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    rC.Total = mBASES * gPARAMS02.PremioAsistenciaCp
                Else
                    rC.Total = mBASES * gPARAMS02.PremioAsistenciaSp
                End If
            End If
            rC.Exento = 0
            rC.Gravado = rC.Total - rC.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured, only Cap1 is used, and nothing is written to Exento, Gravado, EX42 or EXEN.
    ''' Uncaptured, the amount is fully exempt and added to EXEN. The cap is minimum wage × 30.4166
    ''' × 10 × 0.13 / 2; a minimum wage of 200 gives ≈ 3954.16. Unlike p_40, the rate test here is
    ''' "S" for the Sp rate and anything else for the Cp rate.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                Dim nSALARIO_MINIMO As Double
                Dim TOPE_INFONAVIT As Double
                Dim TASA_INFONAVIT As Double
                Dim nTOTAL As Double
                Dim DIAS_BIMESTRE As Integer
                Dim nDIAS_TO As Integer

                If mCONCEPTOS.Item("42").Capturado = True Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    Else
                        mCONCEPTOS.Item("42").Total = 0
                    End If
                Else
                    nSALARIO_MINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                    TOPE_INFONAVIT = nSALARIO_MINIMO * 30.4166 * 10 * 0.13
                    TOPE_INFONAVIT /= 2
                    DIAS_BIMESTRE = mPERIODO_.Dias
                    ' CInt rounds to the nearest integer with ties going to the even value, so
                    ' fractional day totals are rounded before use.
                    nDIAS_TO = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("02").Total)

                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        TASA_INFONAVIT = gPARAMS02.FondoAhorroSp
                    Else
                        TASA_INFONAVIT = gPARAMS02.FondoAhorroCp
                    End If

                    ' Compares a full period's contribution with the cap. When the period has 0
                    ' days this value is 0, so the first branch runs and the division below is
                    ' never reached.
                    nTOTAL = mTRABAJADOR_.SueldoDiario * DIAS_BIMESTRE * TASA_INFONAVIT
                    If nTOTAL <= TOPE_INFONAVIT Then
                        ' Under the cap, the wage × rate is paid for the counted days. For
                        ' example, a wage of 500 at 0.13 over 15 days gives 975, which is below
                        ' 3954.16. With 13 + 0 + 1 = 14 counted days, the result is 910.
                        nTOTAL = mTRABAJADOR_.SueldoDiario * TASA_INFONAVIT * nDIAS_TO
                    Else
                        ' Over the cap, the cap is spread per period day and paid for the counted
                        ' days.
                        nTOTAL = (TOPE_INFONAVIT / DIAS_BIMESTRE) * nDIAS_TO
                    End If
                    .Item("42").Total = nTOTAL
                    .Item("EX42").Total = nTOTAL
                    .Item("EXEN").Total += .Item("EX42").Total
                    .Item("42").Exento = nTOTAL
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured value sets Total. Exento and Gravado are both forced to 0, so this concept
    ''' adds nothing to the taxable or exempt split or to any group total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim rC As CLS_CONCEPTO = mCONCEPTOS.Item("42A")
            If rC.Capturado = True Then
                If rC.Cap1 <> 0 Then
                    rC.Total = rC.Cap1
                ElseIf rC.Cap2 <> 0 Then
                    rC.Total = rC.Cap2
                ElseIf rC.Cap3 <> 0 Then
                    rC.Total = rC.Cap3
                Else
                    rC.Total = 0
                End If
            End If
            rC.Exento = 0
            rC.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_42A for concept "44": the captured value becomes Total, and Exento and Gravado are
    ''' set to 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim rC As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If rC.Capturado = True Then
                If rC.Cap1 <> 0 Then
                    rC.Total = rC.Cap1
                ElseIf rC.Cap2 <> 0 Then
                    rC.Total = rC.Cap2
                ElseIf rC.Cap3 <> 0 Then
                    rC.Total = rC.Cap3
                Else
                    rC.Total = 0
                End If
            End If
            rC.Exento = 0
            rC.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only the captured value is written. Exento and Gravado are left untouched, so they keep any
    ''' earlier values.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim rC As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            If rC.Capturado = True Then
                If rC.Cap1 <> 0 Then
                    rC.Total = rC.Cap1
                ElseIf rC.Cap2 <> 0 Then
                    rC.Total = rC.Cap2
                ElseIf rC.Cap3 <> 0 Then
                    rC.Total = rC.Cap3
                Else
                    rC.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total is the annual accumulation of "54" minus half the current Total of
    ''' "71". For example, 12000 - 3000/2 gives 10500. Concept "71" must be calculated first, and
    ''' Exento and Gravado are not set.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim rC As CLS_CONCEPTO = mCONCEPTOS.Item("43")
            If rC.Capturado = True Then
                If rC.Cap1 <> 0 Then
                    rC.Total = rC.Cap1
                ElseIf rC.Cap2 <> 0 Then
                    rC.Total = rC.Cap2
                ElseIf rC.Cap3 <> 0 Then
                    rC.Total = rC.Cap3
                Else
                    rC.Total = 0
                End If
            Else
                rC.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region

End Class
