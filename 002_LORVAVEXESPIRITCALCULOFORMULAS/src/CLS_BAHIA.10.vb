' Runs the payroll calculation for one worker and one period through the three I_FORMULARIO entry
' points: the regular payroll run, the aguinaldo run and the savings-fund run. Each entry point
' checks the worker's CalcularNomina flag and then calls the concept methods of the partial class
' in a fixed order. Every one of those methods reads and writes the shared mCONCEPTOS collection,
' so a step sees the totals left by the steps above it. The regular run counts days first, then
' earnings, then fills in captured amounts and builds the taxable totals. It then computes income
' tax and deductions, provisions, final totals, net pay and rounding. The helpers here copy
' captured amounts into concept totals, split totals into taxable and exempt parts, and route
' taxable amounts into the PGR tax groups.
Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills in earning concepts that no formula has set. Only concepts whose trimmed, upper-cased
    ''' TipoConcepto is "P" and whose Total is still exactly 0 are touched, so amounts calculated by
    ''' the p_ methods are never overwritten. The worker, period, annual, balance, overtime and
    ''' operation arguments are accepted but not read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal Operacion As String)

        Try
            For Each miCon As CLS_CONCEPTO In mCONCEPTOS
                ' Uses And, not AndAlso, so TipoConcepto and Total are both evaluated for every
                ' concept in the collection.
                If miCon.TipoConcepto.Trim.ToUpper = "P" And miCon.Total = 0 Then

                    ' Takes the first non-zero captured field in the order Cap1, Cap2, Cap3. For
                    ' example, with Cap1 = 0, Cap2 = 350 and Cap3 = 100, Total becomes 350. An
                    ' uncaptured concept keeps its Total of 0.
                    If miCon.Capturado Then
                        If miCon.Cap1 <> 0 Then
                            miCon.Total = miCon.Cap1
                        ElseIf miCon.Cap2 <> 0 Then
                            miCon.Total = miCon.Cap2
                        ElseIf miCon.Cap3 <> 0 Then
                            miCon.Total = miCon.Cap3
                        Else
                            miCon.Total = 0
                        End If
                    End If
                    ' The split is reset for every matching concept, whether or not it was
                    ' captured. No part is treated as exempt here. Gravado equals Total only when
                    ' ClaseCon is exactly "NORMAL", a comparison that is case- and
                    ' space-sensitive, unlike the TipoConcepto test above; for any other class it
                    ' is 0.
                    miCon.Exento = 0
                    miCon.Gravado = IIf(miCon.ClaseCon = "NORMAL", miCon.Total, 0)

                End If
            Next
        Catch ex As Exception
            ' Any exception ends the loop at the failing concept, so the concepts after it keep
            ' their previous values. The run continues, because the error is only shown and not
            ' rethrown.
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to one of the accumulator concepts
    ''' PGR1, PGR2 or PGR3, chosen by the concept's Reglamento code. For example, with Total 1000
    ''' and Exento 200, 800 is added. Because it adds rather than assigns, calling it twice for the
    ''' same concept counts that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reglamento holds a character code, so it is compared with the code points of "P",
            ' "V" and "O". Any other value matches no case and adds nothing.
            Select Case mCONCEPTO.Reglamento
                Case AscW("P"c)
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case AscW("V"c)
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case AscW("O"c)
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares every deduction concept, meaning those whose trimmed, upper-cased TipoConcepto is
    ''' "D", before the d_ formulas run. Unlike the earnings helper, there is no Total = 0 guard, so
    ''' a captured deduction always replaces whatever Total it held.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal AplicaSaldos As Boolean, _
        ByVal Operacion As String)

        Try

            For Each miCon As CLS_CONCEPTO In mCONCEPTOS
                If miCon.TipoConcepto.Trim.ToUpper = "D" Then

                    ' A captured deduction takes the first non-zero field among Cap1, Cap2 and
                    ' Cap3. If all three are zero, its Total is set to 0 even if it had a value
                    ' before.
                    If miCon.Capturado Then
                        If miCon.Cap1 <> 0 Then
                            miCon.Total = miCon.Cap1
                        ElseIf miCon.Cap2 <> 0 Then
                            miCon.Total = miCon.Cap2
                        ElseIf miCon.Cap3 <> 0 Then
                            miCon.Total = miCon.Cap3
                        Else
                            miCon.Total = 0
                        End If
                    Else
                        ' Only uncaptured concepts that carry a running balance are handed to
                        ' MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo, together with the balance
                        ' collection and the operation code. When AplicaSaldos is False, their
                        ' Total is left as it was.
                        If AplicaSaldos Then
                            If miCon.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(miCon, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions carry no taxable or exempt split, so both parts are zeroed for
                    ' every "D" concept.
                    miCon.Exento = 0
                    miCon.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that lies before today. It first tries
    ''' the anniversary in the current year and falls back to the previous year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mUltimoAniversa As String
        Dim ValorAnos As Integer

        Dim Mes As Integer
        Dim Dia As Integer
        Dim VAniversario As Date

        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        ' A hire date of 29 February becomes 28 February in a non-leap current year, because that
        ' day does not exist. Every other date keeps its own day and month.
        If Not (Mes = 2 And Dia = 29) = True OrElse System.DateTime.IsLeapYear(Date.Now.Year) Then

            ' The date is built as a day/month/year string, so Convert.ToDateTime reads it under
            ' the current culture's date format.
            mUltimoAniversa = Dia & "/" & Mes & "/" & Date.Now.Year.ToString

        Else
            mUltimoAniversa = (Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString

        End If

        VAniversario = Convert.ToDateTime(mUltimoAniversa)
        ' DateDiff counts day boundaries from the anniversary's midnight to now. For example, if
        ' the anniversary was 10 days ago the result is 10 and the current-year date is returned.
        ' If it is today the result is 0, and if it is later this year the result is negative;
        ' both lead to the previous year.
        ValorAnos = CType(DateDiff(DateInterval.Day, VAniversario, DateTime.Now), Integer)
        If ValorAnos > 0 Then
            Return VAniversario
        Else
            ' For a 29 February hire date, the previous year's anniversary is the 29th if that
            ' year was a leap year, and otherwise the 28th.
            If (Mes = 2 And Dia = 29) = True Then

                If DateTime.IsLeapYear(DateTime.Now.Year - 1) = True Then
                    mUltimoAniversa = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
                Else
                    mUltimoAniversa = (Dia - 1) & "/" & Mes & "/" & (Date.Now.Year - 1)
                End If

            Else
                mUltimoAniversa = Dia & "/" & Mes & "/" & (Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(mUltimoAniversa)
        End If
    End Function

    ''' <summary>
    ''' Regular payroll run. The order of calls matters because each step reads concept values that
    ''' earlier steps left in mCONCEPTOS. The same collection is reused for totals, taxes and net
    ''' pay within this one call.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' A worker flagged not to be calculated skips the whole pipeline and only gets
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    'Calcula Dias que Falto ____________________________________________
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    ' Runs after the individual absence and leave counters above and before the
                    ' counters of worked and paid days below.
                    .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    'Calcula Dias Vigentes y Dias que Pago y Dias Imss__________________
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'Calcula Dias de Septimo ___________________________________________
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" Then
                        .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    ' CONCEPTOS DE PERCEPCION ( P )
                    '01 SUELDO
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '03 Comisiones'
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Runs after every p_ formula, so only earnings that those formulas left at 0
                    ' fall back to captured amounts. It must stay before c_PERC and the exempt and
                    ' taxable totals, or captured earnings would be missing from them.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' This first totals pass feeds the income tax steps. c_PERC_PERCEPCIONES_ runs
                    ' again near the end, after the deductions and provisions, to produce the
                    ' final totals.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '_______________'
                    ' Descuentos del Trabajador
                    '_______________'

                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' Period tax table "99" selects the income tax variant from
                    ' gPARAMS02.ISPTProyectaPeriodo. Any value other than 1, 2 or 3 computes no
                    ' income tax in this branch. Every other table uses the table-based
                    ' calculation.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 'no proyecta
                                ' Impuesto Sobre La Renta
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 'proyecta ene dic
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 ' proyecta solo con subsidio disminuido
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        ' Impuesto Sobre La Renta
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' esta funcion pasa los manuales de todos los impuestos a otros rubros

                    ' These tax adjustments run after the main income tax step and after
                    ' d_51x_REGLAMENTO_86_, so they start from the tax already computed for the
                    ' period.
                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Runs after every other deduction formula in this sequence.
                    .d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '_______________'
                    ' Provision
                    '_______________'

                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Final totals are taken after every deduction and provision, so they include
                    ' everything computed above.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' TOTALES
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  ' TOTALES

                    ' The regular run uses c_CHEQ_NOMINA_ELECTRONICA2_. The aguinaldo and
                    ' savings-fund runs call c_CHEQ_NOMINA_ELECTRONICA_ instead.
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Rounding is applied after the net amount has been computed, followed only by
                    ' c_DOS_POR_CIENTO_SN_.
                    .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' An exception stops the remaining steps for this worker. Values already written to
            ' mCONCEPTOS by earlier steps stay in place.
            MessageBox.Show("CLS_BAHIA.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo run. It computes only concepts 29 and 30, then the exempt and taxable totals,
    ''' income tax with the same table and projection choice as the regular run, the tax adjustments
    ''' and the alimony deduction. fnAplicaPercepciones and fnAplicaSaldoSyDeducciones are not
    ''' called, so captured amounts and balances are not pulled into this run.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            ' As in the regular run, a worker who is not calculated gets only
            ' c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                With Me

                    ' CONCEPTOS DE PERCEPCION ( P )

                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' These totals must come after the two earnings above and before income tax,
                    ' which is computed from them.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '_______________'
                    ' Descuentos del Trabajador
                    '_______________'
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 'no proyecta
                                ' Impuesto Sobre La Renta
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 'proyecta ene dic
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 ' proyecta solo con subsidio disminuido
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        ' Impuesto Sobre La Renta
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Only the annual adjustment follows here. The credit adjustment and subsidy
                    ' complement from the regular run are not applied in this run.
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' esta funcion pasa los manuales de todos los impuestos a otros rubros

                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Final totals are taken again after the tax and alimony deductions.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' TOTALES
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  ' TOTALES

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_BAHIA.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

#Region "_____ Percepcion P C _____"
    ''' <summary>
    ''' Savings-fund run. It computes interest, the worker and company refunds and their settlement,
    ''' then the exempt and taxable totals and net pay. No income tax or other deduction formula is
    ''' called.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            ' Unlike the other two runs, nothing is done when CalcularNomina is False, so
            ' c_NO_CALCULADO_INCAPACITADO is not called.
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    ' CONCEPTOS DE PERCEPCION ( P )
                    .p_28_INTERESES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Run after the exempt and taxable steps to produce the totals used for net
                    ' pay.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' TOTALES
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  ' TOTALES

                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With

            End If

        Catch ex As Exception
            ' An exception ends the run for this worker and is only shown, not rethrown.
            MessageBox.Show("CLS_BAHIA.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
#End Region


End Class
