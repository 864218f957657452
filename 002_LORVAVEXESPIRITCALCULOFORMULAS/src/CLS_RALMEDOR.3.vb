' Computes one worker's payroll concepts for one period, such as bonuses, year-end pay, profit
' sharing, savings fund and its payouts, by writing Total, Exento and Gravado on entries of the
' shared concept collection looked up by code. Most methods share one pattern: when the entry is
' marked as captured, Total is taken from the first nonzero of Cap1, Cap2 and Cap3; otherwise a
' formula or an earlier value is used. Several methods also add into running accumulator entries
' (PGR1, PGR2, PGR3, EXEN), so each must run once per calculation or those sums grow twice. Some
' formulas read Totals that other concepts must already hold, such as 01, 02, 54, 71, DVIG and
' DVAC. Any exception is shown in a message box and swallowed, which leaves entries as far as the
' method got.
#Region "IMPORTS"

Imports System.Data.SqlClient
Imports MINETRA.CONEXIONES.SQL
Imports MINETRA.CLS_DATOS
Imports MINETRA.LOGIC

#End Region

Partial Public Class CLS_RALMEDOR : Implements I_FORMULARIO
#Region "SABADO 9/Diciembre"
#Region "METODOS"
#Region "PERCEPCIONES"
#Region "EXTRAS"
#Region "1-24"
#Region "Puestos complementarios"


    ''' <summary>
    ''' Picks the first nonzero of Cap1, Cap2 and Cap3 as Total without checking Capturado; if all
    ''' three are zero, Total keeps whatever it held on entry. The full Total is then added to the
    ''' PGR1 accumulator and marked wholly taxable.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim HCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            ' Assigning the collection only copies the reference, so every write through
            ' HCONCEPTOS lands in the caller's mCONCEPTOS.
            HCONCEPTOS = mCONCEPTOS

            If HCONCEPTOS("24A").Cap1 <> 0 Then
                HCONCEPTOS("24A").Total = HCONCEPTOS("24A").Cap1

            ElseIf HCONCEPTOS("24A").Cap2 <> 0 Then
                HCONCEPTOS("24A").Total = HCONCEPTOS("24A").Cap2

            ElseIf HCONCEPTOS("24A").Cap3 <> 0 Then
                HCONCEPTOS("24A").Total = HCONCEPTOS("24A").Cap3

            End If
            ' EXENTO-GRAVADO
            HCONCEPTOS("PGR1").Total = HCONCEPTOS("PGR1").Total + HCONCEPTOS("24A").Total
            HCONCEPTOS("24A").Exento = 0
            ' With Exento forced to zero, Gravado always equals Total.
            HCONCEPTOS("24A").Gravado = HCONCEPTOS("24A").Total - HCONCEPTOS("24A").Exento

        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " + ex.Message)
        End Try
    End Function

#End Region
#Region "Ayudas de Renta"


    ''' <summary>
    ''' Same pattern as the 24A method, applied to concept 27: the first nonzero capture becomes
    ''' Total, all of it is added to PGR1, and none of it is exempt.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim HCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            HCONCEPTOS = mCONCEPTOS

            If HCONCEPTOS("27").Cap1 <> 0 Then
                HCONCEPTOS("27").Total = HCONCEPTOS("27").Cap1

            ElseIf HCONCEPTOS("27").Cap2 <> 0 Then
                HCONCEPTOS("27").Total = HCONCEPTOS("27").Cap2

            ElseIf HCONCEPTOS("27").Cap3 <> 0 Then
                HCONCEPTOS("27").Total = HCONCEPTOS("27").Cap3

            End If
            ' EXENTO-GRAVADO
            HCONCEPTOS("PGR1").Total = HCONCEPTOS("PGR1").Total + HCONCEPTOS("27").Total
            HCONCEPTOS("27").Exento = 0
            HCONCEPTOS("27").Gravado = HCONCEPTOS("27").Total - HCONCEPTOS("27").Exento

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function

#End Region
#Region "Otras percepciones"


    ''' <summary>
    ''' Same pattern for concept 29. When Cap1 through Cap3 are all zero, the earlier Total is still
    ''' added to PGR1 again.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim HCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            HCONCEPTOS = mCONCEPTOS

            If HCONCEPTOS("29").Cap1 <> 0 Then
                HCONCEPTOS("29").Total = HCONCEPTOS("29").Cap1

            ElseIf HCONCEPTOS("29").Cap2 <> 0 Then
                HCONCEPTOS("29").Total = HCONCEPTOS("29").Cap2

            ElseIf HCONCEPTOS("29").Cap3 <> 0 Then
                HCONCEPTOS("29").Total = HCONCEPTOS("29").Cap3

            End If
            ' EXENTO-GRAVADO
            HCONCEPTOS("PGR1").Total = HCONCEPTOS("PGR1").Total + HCONCEPTOS("29").Total

            HCONCEPTOS("29").Exento = 0
            HCONCEPTOS("29").Gravado = HCONCEPTOS("29").Total - HCONCEPTOS("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function

#End Region
#End Region
#Region "ESPECIALES"
#Region "30-34"
#Region "Aguinaldo"

    'EX 5 d visional
    'Activo 8.3.1.4
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Holds the remaining exempt allowance in money, not days, despite the name.
        Dim HDIAS As Double
        Try
            ' On manual capture, Cap1 is read as a number of days and scaled by the daily wage,
            ' while Cap2 is read as a ready amount. For example, Cap1 = 15 and SueldoDiario = 300
            ' gives Total = 4500.
            If mCONCEPTOS("30").Capturado = True Then 'TRUE CAPTURA MANUAL
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR
                ' With no manual capture, Cap1 is still taken as days carried from the earlier
                ' period.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            'DETERMINACION DEL MONTO EXENTO
            HDIAS = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30) '@ PESOS
            'resta de lo utilizado
            HDIAS = HDIAS - mANUALES("EX30").AcumuladoAnual

            ' The allowance is the minimum wage times 30, less the exempt amount already used this
            ' year (EX30 AcumuladoAnual), floored at zero. For example, a minimum wage of 200
            ' gives 6000; with 1000 already used, 5000 remains.
            HDIAS = IIf(HDIAS < 0, 0, HDIAS)

            ' Splits Total against the remaining allowance. With Total 8000 and allowance 5000:
            ' EX30 = 5000, PGR2 grows by 3000, Exento 5000 and Gravado 3000. With Total 4000,
            ' everything is exempt and PGR2 grows by 0.
            If mCONCEPTOS("30").Total > HDIAS Then
                'EXENTO
                mCONCEPTOS("EX30").Total = HDIAS
                mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                'GRAVADO
                mCONCEPTOS("30").Exento = HDIAS
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                'GRAVADO
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like p_30_AGUINALDO_, but on manual capture Cap1 is an amount rather than days.
    ''' Otherwise the method prorates year-end pay from the start of the termination year, or from a
    ''' later hire date, up to the termination date, and writes the prorated days back into Cap1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim HTABLA As DataTable
                Dim HDIAS_VAC_TOMADOS As Integer
                Dim HDIAS_DE_AGUINALDO As Double
                Dim DIAS_PROPORCION As Integer
                Dim primer_dia As Date
                Dim total As Double
                If .Item("30").Capturado = True Then 'TRUE CAPTURA MANUAL
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR

                    ' The proration window starts on January 1 of the year of FechaBaja.
                    primer_dia = "01/01/" & mTRABAJADOR.FechaBaja.Year.ToString
                    ' A hire date inside the termination year moves the start forward.
                    If mTRABAJADOR.FechaIngreso >= primer_dia Then
                        primer_dia = mTRABAJADOR.FechaIngreso
                    End If

                    'VALIDANDO AUSENTISMOS
                    HTABLA = mTRABAJADOR.GetAusentismos

                    ' Each absence row of type F, P, X or S dated inside the window counts as one
                    ' day off. If GetAusentismos gives no table, the count stays at zero.
                    If HTABLA IsNot Nothing Then
                        ' DataTable.Select expressions take dates as #MM/dd/yyyy# literals, which
                        ' is why both bounds are formatted that way.
                        Dim sFILTER As String = "(fecha_ausentismo>=#" & Format(primer_dia, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Dim FILAS() As DataRow = HTABLA.Select(sFILTER)
                        HDIAS_VAC_TOMADOS = FILAS.Length
                    End If

                    ' DateDiff excludes the end day, so the +1 below makes the count inclusive.
                    ' For example, Jan 1 to Mar 31 gives 89; minus 4 absences gives 85; plus 1
                    ' gives 86.
                    DIAS_PROPORCION = DateDiff(DateInterval.Day, primer_dia, mTRABAJADOR.FechaBaja)
                    DIAS_PROPORCION -= HDIAS_VAC_TOMADOS

                    ' A termination date before the window start yields zero days, so the total
                    ' becomes 0.
                    If mTRABAJADOR.FechaBaja >= primer_dia Then
                        DIAS_PROPORCION += 1
                    Else
                        DIAS_PROPORCION = 0
                    End If
                    ' Daily share of the annual entitlement. For example, 15 / 365 × 86 days ≈
                    ' 3.534 days; times a SueldoDiario of 300 that is ≈ 1060.27.
                    HDIAS_DE_AGUINALDO = mTRABAJADOR.PrestacionAguinaldo / 365

                    Dim HDIAS As Integer

                    HDIAS = DIAS_PROPORCION
                    total = HDIAS_DE_AGUINALDO * HDIAS * mTRABAJADOR.SueldoDiario
                    ' Cap1 is overwritten with the prorated day count, so a later run that reads
                    ' Cap1 sees days, not the original capture.
                    .Item("30").Cap1 = HDIAS_DE_AGUINALDO * HDIAS
                    .Item("30").Total = total
                End If
                ' The exempt split below mirrors p_30_AGUINALDO_: the minimum wage times 30, less
                ' the EX30 already used this year, floored at zero. It then fills EX30, PGR2,
                ' Exento and Gravado.
                Dim HDIAS2 As Double
                'DETERMINACION DEL MONTO EXENTO
                HDIAS2 = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30) '@ PESOS

                'resta de lo utilizado
                HDIAS2 = HDIAS2 - mANUALES("EX30").AcumuladoAnual

                HDIAS2 = IIf(HDIAS2 < 0, 0, HDIAS2)

                If .Item("30").Total > HDIAS2 Then
                    'EXENTO
                    .Item("EX30").Total = HDIAS2
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    'GRAVADO
                    .Item("30").Exento = HDIAS2
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    'GRAVADO
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " + ex.Message)
            End Try
        End With
    End Function

#End Region
#Region "PTU"


    ''' <summary>
    ''' Manual capture takes the first nonzero of Cap1 through Cap3, or 0. Without capture, Total is
    ''' left as it came in, and only the exempt split runs.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                Dim HDIAS As Double

                If mCONCEPTOS("31").Capturado = True Then 'TRUE CAPTURA MANUAL
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR

                End If
                'no tiene los anteriores acumulados de la base de datos
                'DETERMINACION DEL MONTO EXENTO
                HDIAS = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15) '@ PESOS

                ' With Total 5000 and a ceiling of 3000: EX31 = 3000, PGR3 grows by 2000, Exento
                ' 3000 and Gravado 2000. At or below the ceiling, everything is exempt and PGR3
                ' gains nothing.
                If .Item("31").Total > HDIAS Then
                    'EXENTO
                    .Item("EX31").Total = HDIAS
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)
                    'GRAVADO
                    .Item("31").Exento = HDIAS
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)
                    'GRAVADO
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same pattern as the 24A method, for concept 31A: Total comes from the first nonzero capture,
    ''' is added in full to PGR1, and is fully taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim HCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            HCONCEPTOS = mCONCEPTOS

            If HCONCEPTOS("31A").Cap1 <> 0 Then
                HCONCEPTOS("31A").Total = HCONCEPTOS("31A").Cap1

            ElseIf HCONCEPTOS("31A").Cap2 <> 0 Then
                HCONCEPTOS("31A").Total = HCONCEPTOS("31A").Cap2

            ElseIf HCONCEPTOS("31A").Cap3 <> 0 Then
                HCONCEPTOS("31A").Total = HCONCEPTOS("31A").Cap3

            End If
            ' EXENTO-GRAVADO
            HCONCEPTOS("PGR1").Total = HCONCEPTOS("PGR1").Total + HCONCEPTOS("31A").Total
            HCONCEPTOS("31A").Exento = 0
            HCONCEPTOS("31A").Gravado = HCONCEPTOS("31A").Total - HCONCEPTOS("31A").Exento

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 31B: Total comes from the first nonzero capture, is added to PGR1,
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim HCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            HCONCEPTOS = mCONCEPTOS

            If HCONCEPTOS("31B").Cap1 <> 0 Then
                HCONCEPTOS("31B").Total = HCONCEPTOS("31B").Cap1

            ElseIf HCONCEPTOS("31B").Cap2 <> 0 Then
                HCONCEPTOS("31B").Total = HCONCEPTOS("31B").Cap2

            ElseIf HCONCEPTOS("31B").Cap3 <> 0 Then
                HCONCEPTOS("31B").Total = HCONCEPTOS("31B").Cap3

            End If
            ' Activo 8.3.1.4

            'EXENTO-GRAVADO
            HCONCEPTOS("PGR1").Total = HCONCEPTOS("PGR1").Total + HCONCEPTOS("31B").Total
            HCONCEPTOS("31B").Exento = 0
            HCONCEPTOS("31B").Gravado = HCONCEPTOS("31B").Total - HCONCEPTOS("31B").Exento

        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " + ex.Message)
        End Try
    End Function

#End Region
#Region "Gratificacion de retiro"


    ''' <summary>
    ''' Total is set only when Capturado is true, from Cap1, then Cap2 (Cap3 is not read), or else
    ''' 0. Without capture, the existing Total is kept. Either way, the full Total is added to PGR2
    ''' as taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim HCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            HCONCEPTOS = mCONCEPTOS
            ' HCONCEPTOS and mCONCEPTOS refer to the same collection, so mixing them below touches
            ' the same entries.
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado = True Then 'TRUE CAPTURA MANUAL
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If
            End With
            ' EXENTO-GRAVADO
            HCONCEPTOS("PGR2").Total = HCONCEPTOS("PGR2").Total + HCONCEPTOS("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function


#End Region
#Region "LIQUIDACIONES"

#End Region
#End Region
#End Region
#End Region
#Region "INCIDENCIAS"

#End Region
#End Region
#Region "DEDUCCIONES"
#Region "PERCEPCIONES"
#Region "BONOS"
#Region "40-42"
#Region "Premio puntualidad"

    ''' <summary>
    ''' The bonus is the sum of the Totals of concepts 01 and 02, times a rate from gPARAMS02, so
    ''' those two concepts must be computed first. Manual capture overrides this with the first
    ''' nonzero of Cap1 through Cap3, or 0.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim HCONCEPTO As CLS_CONCEPTO
        Try
            HCONCEPTO = mCONCEPTOS("40")

            If HCONCEPTO.Capturado = True Then 'TRUE CAPTURA MANUAL
                If HCONCEPTO.Cap1 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap1
                ElseIf HCONCEPTO.Cap2 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap2
                ElseIf HCONCEPTO.Cap3 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap3
                Else
                    HCONCEPTO.Total = 0
                End If
            Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR
                Dim HSUELDO_TOTAL As Double = 0
                HSUELDO_TOTAL = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                ' Only a worker type whose trimmed text starts with "C" uses the Cp rate; any
                ' other type, including an empty one, uses the Sp rate. For example, 3000 + 500 at
                ' a rate of 0.10 gives 350.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then 'CAMPO

                    HCONCEPTO.Total = HSUELDO_TOTAL * gPARAMS02.PremioPuntualidadCp
                Else 'RALMEDOR
                    HCONCEPTO.Total = HSUELDO_TOTAL * gPARAMS02.PremioPuntualidadSp
                End If
            End If

            ' EXENTO-GRAVADO
            HCONCEPTO.Exento = 0
            ' The bonus is fully taxable and is not added to any PGR accumulator here.
            HCONCEPTO.Gravado = HCONCEPTO.Total - HCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function

#End Region
#Region "Premio asistencia"


    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad with the attendance rates: (Total of 01 + Total of 02) times
    ''' PremioAsistenciaCp for types starting with "C", otherwise PremioAsistenciaSp.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim HCONCEPTO As CLS_CONCEPTO
        Try
            HCONCEPTO = mCONCEPTOS("41")

            If HCONCEPTO.Capturado = True Then 'TRUE CAPTURA MANUAL
                If HCONCEPTO.Cap1 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap1
                ElseIf HCONCEPTO.Cap2 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap2
                ElseIf HCONCEPTO.Cap3 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap3
                Else
                    HCONCEPTO.Total = 0
                End If
            Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR
                Dim HSUELDO_TOTAL As Double = 0
                HSUELDO_TOTAL = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then 'CAMPO
                    HCONCEPTO.Total = HSUELDO_TOTAL * gPARAMS02.PremioAsistenciaCp
                Else 'RALMEDOR

                    HCONCEPTO.Total = HSUELDO_TOTAL * gPARAMS02.PremioAsistenciaSp
                End If
            End If

            ' EXENTO-GRAVADO
            HCONCEPTO.Exento = 0
            HCONCEPTO.Gravado = HCONCEPTO.Total - HCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function

#End Region
#Region "FONDO DE AHORRO"

    ''' <summary>
    ''' On manual capture, Total is Cap1 or 0, and Exento, Gravado and EXEN are left untouched.
    ''' Otherwise a contribution is computed from the daily wage and a rate, capped through a
    ''' minimum-wage-based amount, and booked entirely as exempt.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With mCONCEPTOS
            Try
                Dim HDIAS_VAC_TOMADOS As Double
                Dim DIAS_PROPORCION As Integer

                Dim HSALARIO_MINIMO As Double
                Dim HPORCIENTO As Double
                Dim HSUELDO_DIARIO As Double
                Dim HMONTO_MINIMO As Double

                If mCONCEPTOS("42").Capturado = True Then
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    Else
                        mCONCEPTOS("42").Total = 0
                    End If
                Else

                    'VERIFICANDO EL SALARIO MINIMO
                    HSALARIO_MINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    'SACANDO EL SALARIO DIARIO
                    'Activo 8.3.1.12
                    HMONTO_MINIMO = HSALARIO_MINIMO * 30.4166 * 10 * 0.13
                    HMONTO_MINIMO = HMONTO_MINIMO / 2

                    'SABER LOS DIAS A PAGAR del corte al dia de BAJA
                    DIAS_PROPORCION = mPERIODO.Dias

                    'SUMANDO LOS DIAS DE VACACIONES
                    'CONSULTANDO LOS PERIODOS
                    HDIAS_VAC_TOMADOS = .Item("DVIG").Total + .Item("DVAC").Total

                    ' The type test here checks for "S" and sends every other type to the Cp rate.
                    ' This is the reverse of the test used by the two bonus methods above.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        HPORCIENTO = gPARAMS02.FondoAhorroSp
                    Else
                        HPORCIENTO = gPARAMS02.FondoAhorroCp
                    End If
                    'MULTIPLICANDO PORCENTAJE * SUELDO DIARIO (ADMON) Ausent.*Sdo.Ordinario
                    HSUELDO_DIARIO = mTRABAJADOR.SueldoDiario * DIAS_PROPORCION * HPORCIENTO

                    ' The projected amount for the whole period picks the branch. For example,
                    ' SueldoDiario 300 × 15 days × 0.13 = 585, which is at or below 3954.158, so
                    ' the amount is 300 × 0.13 × (DVIG + DVAC). Above the cap, the cap is spread
                    ' per period day and multiplied by those same days.
                    If HSUELDO_DIARIO <= HMONTO_MINIMO Then
                        HSUELDO_DIARIO = mTRABAJADOR.SueldoDiario * HPORCIENTO * HDIAS_VAC_TOMADOS
                    Else
                        HSUELDO_DIARIO = HMONTO_MINIMO / DIAS_PROPORCION * HDIAS_VAC_TOMADOS
                    End If
                    'GUARDANDO EN EL TOTAL
                    .Item("42").Total = HSUELDO_DIARIO
                    ' The whole amount is recorded as exempt in EX42 and added to the EXEN
                    ' accumulator, so Gravado comes out 0.
                    .Item("EX42").Total = HSUELDO_DIARIO
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX42").Total

                    ' EXENTO-GRAVADO
                    mCONCEPTOS("42").Exento = HSUELDO_DIARIO
                    mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

                End If

                Return Nothing
            Catch ex As Exception
                MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Only a manual capture sets Total; without one, Total stays as received. Exento and Gravado
    ''' are both forced to 0 whatever Total holds.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim HCONCEPTO As CLS_CONCEPTO
        Try
            HCONCEPTO = mCONCEPTOS("42A")

            If HCONCEPTO.Capturado = True Then 'TRUE CAPTURA MANUAL
                If HCONCEPTO.Cap1 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap1
                ElseIf HCONCEPTO.Cap2 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap2
                ElseIf HCONCEPTO.Cap3 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap3
                Else
                    HCONCEPTO.Total = 0
                End If
            Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR
                'NINGUNA
            End If

            ' EXENTO-GRAVADO
            HCONCEPTO.Exento = 0
            HCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

#End Region
#End Region
#End Region
#Region "SALIDAS"
#Region "FONDO DE AHORRO"


    ''' <summary>
    ''' Only a manual capture sets Total from the first nonzero of Cap1 through Cap3; without one,
    ''' nothing is computed. Exento and Gravado are both zeroed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'NO SE ESPECIFICA CUANDO SE HA UTILIZADO EL SALDO A FAVOR
        'Caso 2: Al momento de baja de las empleadas de salario mínimo y sin saldo a favor por F.A., no será calculado F.A, se aplicará la devolución de F.A que proviene del 2002, más aportaciones de nominas. (este proceso lo realizará el sistema con programas diseñados) 
        Dim HCONCEPTO As CLS_CONCEPTO
        Try
            HCONCEPTO = mCONCEPTOS("44")

            If HCONCEPTO.Capturado = True Then 'TRUE CAPTURA MANUAL
                If HCONCEPTO.Cap1 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap1
                ElseIf HCONCEPTO.Cap2 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap2
                ElseIf HCONCEPTO.Cap3 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap3
                Else
                    HCONCEPTO.Total = 0
                End If
            Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR
                'NINGUNA
            End If
            ' EXENTO-GRAVADO
            HCONCEPTO.Exento = 0
            HCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a manual capture sets Total. Exento and Gravado are not written here, so they keep
    ''' earlier values.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim HCONCEPTO As CLS_CONCEPTO
        Try
            HCONCEPTO = mCONCEPTOS("44A")

            If HCONCEPTO.Capturado = True Then 'TRUE CAPTURA MANUAL
                If HCONCEPTO.Cap1 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap1
                ElseIf HCONCEPTO.Cap2 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap2
                ElseIf HCONCEPTO.Cap3 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap3
                Else
                    HCONCEPTO.Total = 0
                End If
            Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR
                'ninguno
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without capture, Total is the annual accumulation of concept 54 minus half of concept 71's
    ''' current Total, so 71 must be computed first. For example, 8000 − 1000 / 2 = 7500. Exento and
    ''' Gravado are not set.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim HCONCEPTO As CLS_CONCEPTO
        Try
            HCONCEPTO = mCONCEPTOS("43")

            If HCONCEPTO.Capturado = True Then 'TRUE CAPTURA MANUAL
                If HCONCEPTO.Cap1 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap1
                ElseIf HCONCEPTO.Cap2 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap2
                ElseIf HCONCEPTO.Cap3 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap3
                Else
                    HCONCEPTO.Total = 0
                End If
            Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR
                'Se calcularan los acumulados que hay a la fecha y se depositaran en el mes de diciembre

                'va solo con el acumulado, (de los que existen a la fecha de baja), 
                'restando prestamos

                HCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula as p_43_LiquidacionFondoAhorroTrabajador, 54 AcumuladoAnual − 71 Total
    ''' / 2, so without manual capture both concepts come out equal. Exento and Gravado are not set.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim HCONCEPTO As CLS_CONCEPTO
        Try
            HCONCEPTO = mCONCEPTOS("43A")

            If HCONCEPTO.Capturado = True Then 'TRUE CAPTURA MANUAL
                If HCONCEPTO.Cap1 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap1
                ElseIf HCONCEPTO.Cap2 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap2
                ElseIf HCONCEPTO.Cap3 <> 0 Then
                    HCONCEPTO.Total = HCONCEPTO.Cap3
                Else
                    HCONCEPTO.Total = 0
                End If
            Else ' FALSE CAPTURA DEL PERIODO ANTERIOR O DE LA BASE DE DATOS PERIODO ANTERIOR
                HCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

#End Region
#End Region
#End Region
#End Region
#End Region
#End Region
End Class
