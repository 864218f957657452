' Computes this period's amounts for several earnings concepts for one worker. Each method reads
' the captured values (Cap1, Cap2, Cap3, Capturado) from the shared concept collection and writes
' back Total, Exento and Gravado. Every method also adds into accumulator concepts in the same
' collection: PGR1 or PGR2 for the taxable base, PERC for concepts 40 and 41, and EXEN and
' EX-prefixed concepts for exempt parts. These accumulators grow with +=, so each method must run
' once per calculation. Methods 40, 41 and 42 read concepts 01, 02P, 05, 14, 20, DVIG, DIAS and
' DPXP, so those must already hold this period's values.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

#Region " 24 PRIMAS Y COMISIONES "
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the total. If all three are zero, Total
    ''' keeps whatever value it already held, and that value is still added to PGR1. The whole
    ''' amount is taxable: Exento is forced to 0, so Gravado equals Total. Example: Cap1 0 and Cap2
    ''' 250 give Total 250, add 250 to PGR1 and leave Gravado 250.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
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
            ' Any failure is shown to the user and not rethrown, so PGR1 may already include this
            ' concept's amount when the message appears.
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 27 AYUDA RENTA "
    ''' <summary>
    ''' Same first-nonzero-capture rule as concept 24A (Cap1, then Cap2, then Cap3), with the amount
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region " 29 OTRAS PERCEPCIONES "
    ''' <summary>
    ''' Same fully taxable first-nonzero-capture pattern as concept 24A, accumulated into PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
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

#Region " 30 AGUINALDO "
    ''' <summary>
    ''' When the concept is captured, Cap1 counts days and is multiplied by the daily salary.
    ''' Otherwise Cap2 is a direct amount, and with neither the total is zero. When the concept is
    ''' not captured, Cap1 times the daily salary is used regardless. The total is then split into
    ''' an exempt part, limited by the remaining annual allowance, and a taxable part added to PGR2.
    ''' mANUALES supplies the year-to-date exempt amount already granted under EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("30").Capturado Then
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

                Dim mEXENTO As Double
                ' The annual exempt ceiling is 30 times the zone minimum wage from the global
                ' parameters, minus the EX30 amount already exempted this year. Example: a minimum
                ' of 100 gives 3000, and with 1000 already accumulated, 2000 remains.
                mEXENTO = gPARAMS02.SalarioMinimoZona * 30
                ' Compares the two Double values through their string forms, so when the texts
                ' match exactly nothing is left exempt.
                If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mEXENTO = 0
                Else
                    mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' A remaining allowance of zero or less is replaced by 0.01, so once the allowance
                ' is used up each later payment still gets one cent exempt.
                mEXENTO = IIf(mEXENTO <= 0, 0.01, mEXENTO)

                ' The exempt part is the smaller of Total and the remaining allowance, and only
                ' the excess goes into PGR2. Example: Total 2500 against 2000 remaining sets EX30
                ' and Exento to 2000, adds 500 to PGR2 and leaves Gravado 500. A Total of 1500
                ' would be fully exempt and add 0.
                If .Item("30").Total > mEXENTO Then
                    .Item("EX30").Total = mEXENTO
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mEXENTO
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

#Region " 31 PTU "
    ''' <summary>
    ''' The first nonzero capture becomes the total, as in concept 24A, but part of it is exempt.
    ''' The exempt part is up to 15 times the minimum wage that GetSalarioMinimo_ returns for this
    ''' worker and period. There is no annual accumulation check here, so the full ceiling applies
    ''' on every call.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If

                Dim mEXENTO As Double
                mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' Example: a minimum wage of 100 gives a 1500 ceiling. A Total of 2000 puts 1500
                ' in EX31 and Exento and adds 500 to PGR2 and Gravado. A Total of 1200 is fully
                ' exempt and adds nothing.
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 31A COMPENSACION_PTU "
    ''' <summary>
    ''' Same fully taxable first-nonzero-capture pattern as concept 24A, added to PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region " 31B GARANTIA_PTU "
    ''' <summary>
    ''' Same fully taxable first-nonzero-capture pattern as concept 24A, added to PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region " 31C COMPENSACION_PTU "
    ''' <summary>
    ''' Only a captured concept takes Cap1 as its total, with no fallback to Cap2 or Cap3; otherwise
    ''' Total keeps its existing value. Either way, that value is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31C").Capturado Then .Item("31C").Total = .Item("31C").Cap1
                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 32B GRATIFICACION_RETIRO "
    ''' <summary>
    ''' When captured, Cap1 wins over Cap2, and zero is used if both are zero. When not captured,
    ''' Total is left as it was. The whole amount is taxable but is added to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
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

#Region " 40 PREMIO_PUNTUALIDAD "
    ''' <summary>
    ''' Workers in departments 0801, 0901 or 1301, or with Clave 1375, are skipped entirely, leaving
    ''' concept 40 and the accumulators untouched. For other workers, a captured Cap1 is used
    ''' directly. Otherwise the premium is derived from the worker type and from the absences that
    ''' fnGetFaltasPremioPuntualidadAsistencia returns between the period's cutoff dates. The result
    ''' is fully taxable and is added to both PGR1 and PERC.
    ''' </summary>
    Public Overridable Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODOS As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
                Dim mTRABAJADORES As CLS_TRABAJADORc = mTRABAJADOR

                If Not (mTRABAJADOR.ClaveDepartamento.Trim = "0801" Or mTRABAJADOR.ClaveDepartamento.Trim = "0901" Or mTRABAJADOR.ClaveDepartamento.Trim = "1301" Or mTRABAJADOR.Clave.Trim = "1375") Then
                    If .Item("40").Capturado Then
                        .Item("40").Total = .Item("40").Cap1
                        .Item("PGR1").Total += .Item("40").Total
                        .Item("PERC").Total += .Item("40").Total
                        .Item("40").Exento = 0
                        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                    Else
                        Dim PM_40 As Double

                        PM_40 = GetSalarioMinimo_(mTRABAJADORES, mPERIODOS)
                        ' Types CA, CAA, CBC, CDA, CFA, CG, CH and CI get PremioPuntualidadCp
                        ' applied to the sum of concepts 01, 02P, 05 and 20, with no absence test.
                        ' Example: a sum of 5000 at a rate of 0.1 gives 500.
                        If mTRABAJADORES.TipoTrabajador.Trim = "CA" Or mTRABAJADORES.TipoTrabajador.Trim = "CAA" Or mTRABAJADORES.TipoTrabajador.Trim = "CBC" Or mTRABAJADORES.TipoTrabajador.Trim = "CDA" Or mTRABAJADORES.TipoTrabajador.Trim = "CFA" Or mTRABAJADORES.TipoTrabajador.Trim = "CG" Or mTRABAJADORES.TipoTrabajador.Trim = "CH" Or mTRABAJADORES.TipoTrabajador.Trim = "CI" Then
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                        ElseIf mTRABAJADORES.TipoTrabajador.Trim = "CB" Or mTRABAJADORES.TipoTrabajador.Trim = "CBB" Or mTRABAJADORES.TipoTrabajador.Trim = "CC" Or mTRABAJADORES.TipoTrabajador.Trim = "CD" Or mTRABAJADORES.TipoTrabajador.Trim = "CE" Or mTRABAJADORES.TipoTrabajador.Trim = "CF" Then
                            ' Types CB, CBB, CC, CD, CE and CF get the same formula only with
                            ' fewer than two absences in the cutoff range. With two or more
                            ' absences, Total keeps its prior value.
                            If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADORES.Clave, mPERIODOS.FechaCorteInicial, mPERIODOS.FechaCorteFinal) < 2 Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                            End If
                        End If
                        ' SA and SB workers need zero absences. Their premium is a flat amount per
                        ' counted day (DVIG + DIAS + DPXP): 6.66 for positions 0605 and 0626 and 4
                        ' for any other position. Example: 7 counted days give 46.62 or 28.
                        If mTRABAJADORES.TipoTrabajador.Trim = "SA" Or mTRABAJADORES.TipoTrabajador.Trim = "SB" Then
                            If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADORES.Clave, mPERIODOS.FechaCorteInicial, mPERIODOS.FechaCorteFinal) = 0 Then
                                If mTRABAJADORES.ClavePuesto.Trim = "0605" Or mTRABAJADORES.ClavePuesto.Trim = "0626" Then
                                    .Item("40").Total = 6.66 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total)
                                Else
                                    .Item("40").Total = 4 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total)
                                End If
                            End If
                        End If
                        ' Types matching none of the lists, or failing the absence test, add
                        ' whatever Total already held.
                        .Item("PGR1").Total += .Item("40").Total
                        .Item("PERC").Total += .Item("40").Total
                        .Item("40").Exento = 0
                        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 41 PREMIO_ASISTENCIA "
    ''' <summary>
    ''' Excludes the same departments and worker key as concept 40. A nonzero Cap1 or a set capture
    ''' flag makes Cap1 the total, even when Cap1 is zero. Otherwise a nonzero Cap2 or Cap3 is used,
    ''' and the premium is computed only when none of these apply. Every branch adds the full
    ''' taxable amount to PGR1 and PERC.
    ''' </summary>
    Public Overridable Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODOS As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
                Dim mTRABAJADORES As CLS_TRABAJADORc = mTRABAJADOR

                If Not (mTRABAJADOR.ClaveDepartamento.Trim = "0801" Or mTRABAJADOR.ClaveDepartamento.Trim = "0901" Or mTRABAJADOR.ClaveDepartamento.Trim = "1301" Or mTRABAJADOR.Clave.Trim = "1375") Then
                    If .Item("41").Cap1 <> 0 Or mCONCEPTOS.Item("41").Capturado Then
                        .Item("41").Total = .Item("41").Cap1
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    ElseIf .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    ElseIf .Item("41").Cap3 <> 0 Then
                        .Item("41").Total = .Item("41").Cap3
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    Else
                        Dim PM_41 As Double

                        PM_41 = GetSalarioMinimo_(mTRABAJADORES, mPERIODOS)
                        ' The computed branch mirrors concept 40, using the PremioAsistenciaCp
                        ' rate for the CA group with no absence test and for the CB group with
                        ' fewer than two absences.
                        If mTRABAJADORES.TipoTrabajador.Trim = "CA" Or mTRABAJADORES.TipoTrabajador.Trim = "CAA" Or mTRABAJADORES.TipoTrabajador.Trim = "CBC" Or mTRABAJADORES.TipoTrabajador.Trim = "CDA" Or mTRABAJADORES.TipoTrabajador.Trim = "CFA" Or mTRABAJADORES.TipoTrabajador.Trim = "CG" Or mTRABAJADORES.TipoTrabajador.Trim = "CH" Or mTRABAJADORES.TipoTrabajador.Trim = "CI" Then
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                        ElseIf mTRABAJADORES.TipoTrabajador.Trim = "CB" Or mTRABAJADORES.TipoTrabajador.Trim = "CBB" Or mTRABAJADORES.TipoTrabajador.Trim = "CC" Or mTRABAJADORES.TipoTrabajador.Trim = "CD" Or mTRABAJADORES.TipoTrabajador.Trim = "CE" Or mTRABAJADORES.TipoTrabajador.Trim = "CF" Then
                            If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADORES.Clave, mPERIODOS.FechaCorteInicial, mPERIODOS.FechaCorteFinal) < 2 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If
                        ' SA and SB workers with zero absences get the PremioAsistenciaSp rate on
                        ' the same 01 + 02P + 05 + 20 base, instead of concept 40's per-day
                        ' amount.
                        If mTRABAJADORES.TipoTrabajador.Trim = "SA" Or mTRABAJADORES.TipoTrabajador.Trim = "SB" Then
                            If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADORES.Clave, mPERIODOS.FechaCorteInicial, mPERIODOS.FechaCorteFinal) = 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        End If
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 42 FONDO_AHORRO "
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim qASISTENCIAS As Integer

                Dim mAHORRO_CAPITALIZACION_05 As Double
                Dim mAHORRO_CAPITALIZACION_14 As Double

                With mTRABAJADOR
                    ' This inner With takes precedence over the outer ones on mPERIODO and
                    ' mTRABAJADOR, so every bare .Item below refers to the concept collection.
                    ' Excluded departments and worker 1375 get a fixed total of 1, fully exempt.
                    ' Captured values take Cap1, or 0 when Cap1 is zero. Otherwise the amount is
                    ' computed from daily salary, a rate chosen by worker type, counted days and a
                    ' ceiling derived from the minimum wage.
                    With mCONCEPTOS
                        If mTRABAJADOR.ClaveDepartamento.Trim = "0801" Or mTRABAJADOR.ClaveDepartamento.Trim = "0901" Or mTRABAJADOR.ClaveDepartamento.Trim = "1301" Or mTRABAJADOR.Clave.Trim = "1375" Then
                            ' This branch sets EX42 but does not add to EXEN, while the computed
                            ' branch does.
                            mCONCEPTOS.Item("42").Total = 1
                            .Item("42").Exento = .Item("42").Total
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                            .Item("EX42").Total = .Item("42").Exento
                        Else
                            ' The captured branch sets only Total; Exento, Gravado, EX42 and EXEN
                            ' are not updated here.
                            If mCONCEPTOS.Item("42").Capturado Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                Else
                                    mCONCEPTOS.Item("42").Total = 0
                                End If
                            Else
                                Dim sSM_42 As Double
                                Dim sSM_15 As Double

                                Dim mDIAS As Integer
                                Dim mTASA As Double
                                Dim mFondoAhorro As Double

                                sSM_42 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                ' The ceiling is minimum wage × 30.4166 × 10 × 0.13, then halved
                                ' at the next step. Example: a minimum of 100 gives 3954.158,
                                ' halved to 1977.079.
                                sSM_15 = sSM_42 * 30.4166 * 10 * 0.13

                                ' ====================================================
                                ' ============= CALCULO DEL TOPE =============
                                ' ====================================================
                                sSM_15 = sSM_15 / 2

                                mDIAS = mPERIODO.Dias

                                ' Counted days: the Double sum is stored in an Integer, which
                                ' under Option Strict Off rounds to the nearest whole number, with
                                ' ties going to even.
                                qASISTENCIAS = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total

                                ' SA and SB use FondoAhorroSp; every other type uses
                                ' FondoAhorroCp.
                                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                    mTASA = gPARAMS02.FondoAhorroSp
                                Else
                                    mTASA = gPARAMS02.FondoAhorroCp
                                End If

                                ' The full-period amount decides which formula applies. Example:
                                ' daily 300, 15 days and rate 0.13 give 585, which is within
                                ' 1977.079, so the result is 300 × 0.13 × counted days (14 days
                                ' give 546). With daily 1500, the full-period amount of 2925
                                ' exceeds the ceiling, so the result becomes 1977.079 / 15 × 14 ≈
                                ' 1845.27.
                                mFondoAhorro = mTRABAJADOR.SueldoDiario * mDIAS * mTASA

                                If mFondoAhorro <= sSM_15 Then
                                    mFondoAhorro = mTRABAJADOR.SueldoDiario * mTASA * qASISTENCIAS
                                Else
                                    ' A period with zero days makes this Double division yield
                                    ' infinity or NaN rather than raise an exception.
                                    mFondoAhorro = (sSM_15 / mDIAS) * qASISTENCIAS
                                End If
                                ' ====================================================


                                ' ====================================================
                                ' ============= CALCULO DE AHORRO POR =============
                                ' ============= CAPITALIZACION =============
                                ' ====================================================
                                If .Item("05").Total >= 0 Then
                                    ' Concept 05 also earns savings at the same rate. The
                                    ' preceding test is >= 0, so a zero total still enters and
                                    ' contributes 0. If the result exceeds the ceiling, it is
                                    ' replaced by the per-day ceiling times the days that concept
                                    ' 05 represents (its total divided by the daily salary).
                                    mAHORRO_CAPITALIZACION_05 = .Item("05").Total * mTASA

                                    If mAHORRO_CAPITALIZACION_05 > sSM_15 Then
                                        mAHORRO_CAPITALIZACION_05 = (sSM_15 / mDIAS) * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                                    End If
                                End If
                                If Not .Item("14").Total = 0 Then
                                    ' Concept 14 adds rate × total with no ceiling applied.
                                    mAHORRO_CAPITALIZACION_14 = .Item("14").Total * mTASA
                                End If

                                mFondoAhorro += mAHORRO_CAPITALIZACION_05
                                mFondoAhorro += mAHORRO_CAPITALIZACION_14
                                ' ====================================================
                                .Item("42").Total = mFondoAhorro
                                ' The entire computed amount is exempt: EX42 and Exento equal
                                ' Total, Gravado is 0, and EX42 is added to the EXEN accumulator.
                                mCONCEPTOS.Item("EX42").Total = mFondoAhorro
                                .Item("EXEN").Total += .Item("EX42").Total
                                .Item("42").Exento = mFondoAhorro
                                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                            End If
                        End If
                    End With

                End With
            End With
        Catch ex As Exception
            ' Reports and swallows any error, so accumulators changed before the failure keep
            ' their new values.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
