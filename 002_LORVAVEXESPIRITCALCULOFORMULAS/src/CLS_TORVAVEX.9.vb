' Computes payroll deduction concepts and absence-day counters for one worker in one period,
' writing each concept's Total in the shared concept collection under its code. Most deductions
' take a value captured in Cap1 to Cap3, sometimes only when Capturado is set. Others derive it
' from global parameters in gPARAMS02, from the worker's daily salary, or from global tables of
' extra worker data and absences. The canteen deduction (59) subtracts the DIASF and DIASJ
' counters, and AJUS/REDO change TOTA, CHEQ and DEDU, so those concepts must hold their values
' before these routines run. Each routine catches its own exception and shows it in a message box,
' so a failure leaves any Total already written in place and the run continues.
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Imports System.Data
Imports System.Math

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is zeroed before the captured check, so an uncaptured 58B always ends at 0 even if an
    ''' earlier pass had set it.
    ''' </summary>
    Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    .Item("58B").Total = 0
                    If (.Item("58B").Capturado = True) Then
                        .Item("58B").Total = .Item("58B").Cap1
                    End If


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: Total is Cap1, or 0 when Cap1 is 0. Otherwise the deduction is the daily food
    ''' amount times the days the worker was present, if the canteen discount is enabled. Example:
    ''' DVIG 15, DIASF 2, DINCAP 1, all other day counters 0 gives 12 days; with Alimentos 10 the
    ''' Total is 120.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Dijas As Integer
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Salario_Minimo As Double = gPARAMS02.UMA_Diario
                        Dim eDescuento As Double = Salario_Minimo * 2.0 * 1.2
                        Dim TipodeCOMEDOR As String
                        ' Reset first, so the uncaptured path ends at 0 when the discount is
                        ' switched off or the worker opts out.
                        .Item("59").Total = 0.0
                        If (.Item("59").Capturado = True) Then
                            If Not (.Item("59").Cap1 = 0) Then
                                .Item("59").Total = .Item("59").Cap1
                            Else
                                .Item("59").Total = 0.0
                            End If
                        Else
                            ' Dijas is an Integer, so each Double sum here is rounded to a whole
                            ' number of days when assigned.
                            Dijas = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DIASC").Total
                            ' Subtracts every absence counter, which is why DIASF and DIASJ must
                            ' already be calculated for this period.
                            Dijas = Dijas - (.Item("DIASF").Total + .Item("DIASJ").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASX").Total + .Item("DIASO").Total)
                            Dijas = Dijas - (.Item("DINCAP").Total + .Item("DFXV").Total)
                            ' The day count is kept in Cap2, so the multiplier behind the Total
                            ' stays visible on the concept.
                            .Item("59").Cap2 = Dijas
                            TipodeCOMEDOR = ""
                            ' Looks the worker up by trimmed key in the extra-data table. Only the
                            ' first matching row is read on the next line.
                            Dim lista_extras() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & "" & mTRABAJADOR.Clave.Trim & "'")
                            If lista_extras.Length > 0 Then TipodeCOMEDOR = IIf(Not IsDBNull(lista_extras(0)("uso_comedor")), lista_extras(0)("uso_comedor"), "")

                            ' With no extra-data row or a null uso_comedor, the type stays blank.
                            ' Its first character is then not "N", so the discount still applies.
                            ' Only a value starting with N or n, after trimming and upper-casing,
                            ' exempts the worker.
                            If gPARAMS02.DescuentoComedor And Mid(TipodeCOMEDOR.Trim.ToUpper, 1, 1) <> "N" Then
                                .Item("59").Total = gPARAMS02.Alimentos * Dijas
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike 58B, Total is not reset: when 60A is not captured, whatever Total it already had is
    ''' kept.
    ''' </summary>
    Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("60A").Capturado = True) Then
                    .Item("60A").Total = .Item("60A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computed whether or not the concept was captured: Cap1 multiplies the daily salary and Cap2
    ''' adds a fixed amount. Example: salary 300, Cap1 2, Cap2 50 gives 650.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero value among Cap1, Cap2 and Cap3 in that order. If all three are 0,
    ''' Total is left unchanged.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If Not (.Item("65").Cap1 = 0) Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf Not (.Item("65").Cap2 = 0) Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf Not (.Item("65").Cap3 = 0) Then
                    .Item("65").Total = .Item("65").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 only when captured; an uncaptured 65A keeps its previous Total.
    ''' </summary>
    Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If (.Item("65A").Capturado = True) Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula as 61: daily salary times Cap1 plus Cap2, applied without checking Capturado.
    ''' </summary>
    Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("65B").Total = ((.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65B").Cap2)

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1; otherwise the existing Total is kept.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("65C").Capturado = True) Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional copy, so an empty Cap1 sets Total to 0.
    ''' </summary>
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charged only when concept 56 has a nonzero Total; otherwise 66 is forced to 0. Captured: the
    ''' first nonzero of Cap1 to Cap3 is used, and 0 when all are 0. Not captured: the policy amount
    ''' is topped up against the bimonthly amount already accumulated in the annual collection.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' Inside the innermost With, .Item refers to mCONCEPTOS. The annual
                            ' collection is reached only through its explicit mANUALES prefix.
                            If Not (.Item("56").Total = 0) Then
                                If (.Item("66").Capturado = True) Then
                                    If Not (.Item("66").Cap1 = 0) Then
                                        .Item("66").Total = .Item("66").Cap1
                                    ElseIf Not (.Item("66").Cap2 = 0) Then
                                        .Item("66").Total = .Item("66").Cap2
                                    ElseIf Not (.Item("66").Cap3 = 0) Then
                                        .Item("66").Total = .Item("66").Cap3
                                    Else
                                        .Item("66").Total = .Item("66").Cap1
                                    End If
                                Else
                                    ' Once the accumulated amount reaches the policy amount, this
                                    ' block is skipped and Total becomes 0.
                                    If (mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                                        ' The end of the bimester is tested first, so a period
                                        ' flagged as both start and end charges the remainder.
                                        ' Example: policy 15, accumulated 10 gives 5.
                                        If (mPERIODO.IsBimestreFin = True) Then
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        ElseIf (mPERIODO.IsBimestreInicio = True) Then
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                        Else
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        End If
                                        ' Leaves early so the zeroing below applies only when
                                        ' nothing remains to charge.
                                        Exit Function
                                    End If
                                    .Item("66").Total = 0.0
                                End If
                            Else
                                .Item("66").Total = 0.0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Direct copy of the captured amount, applied whether or not Capturado is set.
    ''' </summary>
    Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67A").Total = .Item("67A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same direct copy as 67A, for concept 67B.
    ''' </summary>
    Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67B").Total = .Item("67B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Direct copy of Cap1 for concept 69.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Direct copy of Cap1 for concept 73.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Direct copy of Cap1 for concept 85.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Direct copy of Cap1 for concept 86.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount comes from CLS_CONCEPTO.GetSobreGiro for this worker, period sequence and period
    ''' key. It overwrites Cap1, so any captured value for 99 is replaced on every run.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1


            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The payable total is TOTA for cash workers and CHEQ for everyone else. That total, plus the
    ''' worker's previous adjustment, is truncated toward zero; the dropped fraction goes to AJUS
    ''' and is added to DEDU. Example: TOTA 1234.56 with previous adjustment 0.30 gives TOTA 1234,
    ''' AJUS 0.86, and DEDU grows by 0.86.
    ''' </summary>
    Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate cuts toward zero, so a negative total such as -5.4 becomes
                    ' -5 with AJUS -0.4. Storing into an Integer throws for totals beyond its
                    ' range, and the catch reports it.
                    Dim Total As Integer = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - Total
                    .Item("TOTA").Total = Total
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    Dim Total As Integer = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - Total
                    .Item("CHEQ").Total = Total
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash workers only: TOTA is rounded to whole units and the difference becomes REDO, which is
    ''' added to DEDU. Other payment types are untouched. Example: TOTA 1234.56 becomes 1235 with
    ''' REDO -0.44.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim d_REDO_REDONDEO As Double
            Dim Total As Double
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even, so 1234.5 becomes 1234 and
                    ' 1235.5 becomes 1236. If TOTA is already whole, as AJUS leaves it, REDO is 0.
                    Total = Math.Round(.Item("TOTA").Total, 0)
                    d_REDO_REDONDEO = .Item("TOTA").Total - Total
                    ' Rounding the difference to cents removes binary floating-point noise before
                    ' it is added to DEDU.
                    d_REDO_REDONDEO = Math.Round(d_REDO_REDONDEO, 2)
                    .Item("REDO").Total = d_REDO_REDONDEO
                    .Item("TOTA").Total = Total
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unjustified absence days: a captured Cap1 wins. Otherwise, only when PagoVigencia is "NO",
    ''' the days are counted from the absences table; for any other setting an uncaptured DIASF is
    ''' left as it was.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias_Faltas As Integer = 0
                        If (mCONCEPTOS.Item("DIASF").Capturado = True) Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf (gPARAMS02.PagoVigencia = "NO") Then

                            Dim Fecha1 As Date
                            Dim Fecha2 As Date
                            ' "A" counts absences between the cutoff dates; any other value uses
                            ' the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Fecha1 = .FechaCorteInicial
                                Fecha2 = .FechaCorteFinal
                            Else
                                Fecha1 = .FechaInicial
                                Fecha2 = .FechaFinal
                            End If
                            ' A last movement date inside the window moves the window's start to
                            ' that date, so absences before it are not counted.
                            If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then Fecha1 = mTRABAJADOR.FechaUltimoMov

                            Dim sfiltro As String = "(cve146='" & "" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='F')"

                            ' Each matching row counts as one day, so two rows for the same date
                            ' count twice.
                            Dim dwAUSENTISMOS() As DataRow = gdtFALTAS.Select(sfiltro)
                            Dias_Faltas = dwAUSENTISMOS.Length
                            ' For period categories starting with "S" the count is capped at 6.
                            ' Example: 8 rows give 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias_Faltas > 6 Then Dias_Faltas = 6
                            mCONCEPTOS.Item("DIASF").Cap1 = Dias_Faltas
                            mCONCEPTOS.Item("DIASF").Total = Dias_Faltas
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity-leave days: unlike DIASF there is no PagoVigencia condition and no cap. Rows come
    ''' from gdtAUSENTISMOSc with type PP, over the same date window.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias_Faltas As Integer = 0
                        If (mCONCEPTOS.Item("DPXP").Capturado = True) Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim Fecha1 As Date
                            Dim Fecha2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Fecha1 = .FechaCorteInicial
                                Fecha2 = .FechaCorteFinal
                            Else
                                Fecha1 = .FechaInicial
                                Fecha2 = .FechaFinal
                            End If

                            ' Same window narrowing as DIASF: a last movement inside the window
                            ' becomes its start date.
                            If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then Fecha1 = mTRABAJADOR.FechaUltimoMov

                            Dim sfiltro As String = "(cve146='" & "" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='PP')"


                            Dim dwAUSENTISMOS() As DataRow = gdtAUSENTISMOSc.Select(sfiltro)
                            Dias_Faltas = dwAUSENTISMOS.Length
                            ' The count is stored in both Cap1 and Total, so Cap1 reflects the
                            ' derived value.
                            mCONCEPTOS.Item("DPXP").Cap1 = Dias_Faltas
                            mCONCEPTOS.Item("DPXP").Total = Dias_Faltas
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Justified absence days: same flow as DIASF, including the PagoVigencia condition and the cap
    ''' of 6 for "S" categories, but counting rows of type J in the faults table.
    ''' </summary>
    Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias_Faltas As Integer = 0
                        If (mCONCEPTOS.Item("DIASJ").Capturado = True) Then
                            mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1
                        ElseIf (gPARAMS02.PagoVigencia = "NO") Then

                            Dim Fecha1 As Date
                            Dim Fecha2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Fecha1 = .FechaCorteInicial
                                Fecha2 = .FechaCorteFinal
                            Else
                                Fecha1 = .FechaInicial
                                Fecha2 = .FechaFinal
                            End If
                            ' A last movement date inside the window moves its start, excluding
                            ' earlier absences.
                            If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then Fecha1 = mTRABAJADOR.FechaUltimoMov


                            Dim sfiltro As String = "(cve146='" & "" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='J')"


                            Dim dwAUSENTISMOS() As DataRow = gdtFALTAS.Select(sfiltro)
                            Dias_Faltas = dwAUSENTISMOS.Length
                            ' The same cap of 6 as DIASF, applied only when the period category
                            ' starts with "S".
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias_Faltas > 6 Then Dias_Faltas = 6
                            mCONCEPTOS.Item("DIASJ").Cap1 = Dias_Faltas
                            mCONCEPTOS.Item("DIASJ").Total = Dias_Faltas
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function
End Class
