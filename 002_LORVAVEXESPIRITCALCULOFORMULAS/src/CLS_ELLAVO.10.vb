' Computes one worker's payroll day counts and cost provisions for one period. Each function reads
' and writes entries of a shared concept collection keyed by short codes such as DNOM, DVIG, DVAC
' and DAUS, using each entry's Capturado flag, Cap1 captured value and Total. The day functions
' take the captured value when there is one. Otherwise they derive days from worker properties,
' then adjust them by the vigency-pay setting in gPARAMS02 and by weekly or fortnightly limits.
' The provision functions then read DNOM, DPEND, DAUS and DINCAP, so each result depends on which
' Totals earlier calls have already written. Each function catches its own errors and shows them
' in a message box; values written before the error stay in the collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO
    'c_DNOM_DiasDeNomina
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Payable days (DNOM): a captured DNOM wins and is copied to DVIG as well. Otherwise a
        ' captured DVIG is copied. Otherwise DNOM is derived from worked days, vacation and SEPD
        ' totals, with absence totals also copied into Cap1 and summed into DAUS.
        Dim mDiasTrabajados_Agrupados As Double = 0
        Dim mFaltasAgrupadas As Double = 0
        Dim mDias_Trabajo As Double = 0
        Try
            'SE INICIALIZAN LOS OBJETOS
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'SI DNOM TIENE DIAS NOMINA
                        If mCONCEPTOS("DNOM").Capturado Then
                            ' Writing DVIG here means a captured DNOM also overrides whatever
                            ' c_DVIG_DiasTrabajados put in DVIG.
                            mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Cap1
                            mCONCEPTOS("DVIG").Total = mCONCEPTOS("DNOM").Cap1
                            'SE VALIDA SI DIAS DE VIGENCIA ESTA CAPTURADA
                        ElseIf mCONCEPTOS("DVIG").Capturado Then
                            ' This branch copies DVIG's Total, not its Cap1, so the value is
                            ' whatever DVIG holds at the time of the call.
                            mCONCEPTOS("DNOM").Total = mCONCEPTOS("DVIG").Total
                        Else
                            'PAGO DE VIGENCIA
                            If gPARAMS02.PagoVigencia = "SI" Then
                                'DIAS NOMINA PAGO DE VIGENCIA
                                mCONCEPTOS("DNOM").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS("DVAC").Total
                                ' With vigency pay on, both grouped sums are still 0 at this
                                ' point, so DNOM is worked days minus DVAC plus SEPD. For example,
                                ' 7 - 1 + 1 = 7.
                                mDias_Trabajo = mCONCEPTOS("DNOM").Total
                                mCONCEPTOS("DNOM").Total = mDias_Trabajo - (mDiasTrabajados_Agrupados + mFaltasAgrupadas) + mCONCEPTOS("SEPD").Total

                                'PAGO DE VIGENCIA NO
                            Else
                                'DIAS NOMINA PRIMERA QUINCENA
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCONCEPTOS("DVIG").Total > 6 And Not (mPERIODO.IsAnioFin) Then
                                    ' Under payroll type "1" outside year end, a DVIG above 6
                                    ' limits the base to 6 days plus the seventh-day share. With
                                    ' SEPD 1, the base is 7 rather than worked days + 1.
                                    mDias_Trabajo = 6 + mCONCEPTOS("SEPD").Total
                                Else
                                    ' SEPD is read from its current Total, which c_SEPD_SeptimoDia
                                    ' sets as DVIG / 6. The result therefore depends on whether
                                    ' that function has already run.
                                    mDias_Trabajo = mTRABAJADOR.DiasTrabajados + mCONCEPTOS("SEPD").Total
                                End If
                                ' Vacation and DIASC days are subtracted from the base. For
                                ' example, a base of 7 with DVAC 1 and DIASC 0 gives DNOM 6.
                                mDiasTrabajados_Agrupados = (mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total)
                                mFaltasAgrupadas = (mCONCEPTOS("DIASF").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total _
                                                    + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total _
                                                    + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total)

                                mCONCEPTOS("DNOM").Total = mDias_Trabajo - mDiasTrabajados_Agrupados
                                ' The same payroll-type-1 rule caps the result at 6 days outside
                                ' year end, even when SEPD pushed the base above that.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCONCEPTOS("DNOM").Total > 6 And Not (mPERIODO.IsAnioFin) Then
                                    mCONCEPTOS("DNOM").Total = 6
                                End If
                                ' Negative results, for example when vacation days exceed the
                                ' base, are clamped to 0.
                                If mCONCEPTOS("DNOM").Total < 0 Then mCONCEPTOS("DNOM").Total = 0

                                ' OBTENER DIAS DE AUSENTISMO
                                mCONCEPTOS("DIASF").Cap1 = mCONCEPTOS("DIASF").Total
                                ' Cap1 of each absence concept receives its current Total, so
                                ' later readers of Cap1 see the derived counts rather than the
                                ' captured ones.
                                mCONCEPTOS("DINCAP").Cap1 = mCONCEPTOS("DINCAP").Total
                                mCONCEPTOS("DIASM").Cap1 = mCONCEPTOS("DIASM").Total
                                mCONCEPTOS("DIAST").Cap1 = mCONCEPTOS("DIAST").Total
                                mCONCEPTOS("DIASO").Cap1 = mCONCEPTOS("DIASO").Total
                                mCONCEPTOS("DIASP").Cap1 = mCONCEPTOS("DIASP").Total
                                mCONCEPTOS("DIASR").Cap1 = mCONCEPTOS("DIASR").Total
                                mCONCEPTOS("DIASS").Cap1 = mCONCEPTOS("DIASS").Total
                                ' DAUS.Cap1 sums only five absence kinds; DINCAP, DIASM and DIAST
                                ' are left out of this figure.
                                mCONCEPTOS("DAUS").Cap1 = mCONCEPTOS("DIASF").Cap1 + mCONCEPTOS("DIASO").Cap1 + mCONCEPTOS("DIASP").Cap1 + mCONCEPTOS("DIASR").Cap1 + mCONCEPTOS("DIASS").Cap1

                                mCONCEPTOS("DAUS").Total = (mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total _
                                                            + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total)

                                ' This assignment replaces the sum just above it, so DAUS.Total
                                ' ends as all eight absence kinds, including DINCAP, DIASM and
                                ' DIAST.
                                mCONCEPTOS("DAUS").Total = (mCONCEPTOS("DIASF").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total _
                                                            + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total _
                                                            + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total)

                            End If
                        End If
                        ' This clamp runs on every path, so a captured negative DNOM or a negative
                        ' DVIG copy also ends as 0.
                        If mCONCEPTOS("DNOM").Total < 0 Then mCONCEPTOS("DNOM").Total = 0
                    End With 'mCONCEPTOS
                End With 'mPERIODO
            End With 'mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '49 PREVISION SOCIAL
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Payable plus pending days, converted to Integer. The conversion rounds
                        ' the Double sum to a whole number, with halves going to the even number.
                        Dim mDias As Integer = .Item("DNOM").Total + .Item("DPEND").Total
                        Dim mSMDF As Double
                        Dim mPROVISION_IMSS As Double
                        Dim mConceptoCF As Double

                        ' The daily minimum wage from GetSalarioMinimo_ times the days gives the
                        ' exempt ceiling. The ceiling is truncated to whole units, for example
                        ' 100.5 × 7 = 703.5 becomes 703.
                        mSMDF = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mPROVISION_IMSS = mSMDF * mDias
                        mPROVISION_IMSS = Decimal.Truncate(mPROVISION_IMSS)

                        'Sumar conceptos de previsiones sociales
                        For Each cConcepto As Object In gPARAMS02.ConceptosPrevisionSocial
                            ' Adds each configured concept's Total onto concept 49's Total, on top
                            ' of any amount 49 already held.
                            .Item("49").Total += .Item(cConcepto).Total
                        Next
                        ' The exempt part is the smaller of the 49 total and the ceiling. For
                        ' example, a total of 900 with a ceiling of 700 gives 700 exempt and 200
                        ' taxed.
                        mConceptoCF = IIf(.Item("49").Total <= mPROVISION_IMSS, .Item("49").Total, mPROVISION_IMSS)
                        .Item("EX49").Total = mConceptoCF
                        ' EXEN and PGR1 are running totals shared with other concepts, so they are
                        ' increased here rather than overwritten.
                        .Item("EXEN").Total += .Item("EX49").Total 'Concepto EXEN = Total de exentos
                        .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total) ' Concepto PGR1 = Gravados
                        .Item("49").Exento = mConceptoCF
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End With 'mCONCEPTOS
                End With 'mPERIODO
            End With 'mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    'DIAS VACACIONES
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Vacation days: a captured nonzero Cap1 wins. Otherwise the worker's DiasVacaciones is
        ' used, but only when it is above 0. In every other case DVAC.Total keeps its prior value.
        Dim mDVACACIONES As Integer = 0
        Dim mDIASV As Integer
        Try


            'SE INICIALIZAN LOS OBJETOS
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'SI DVAC ESTA CAPTURADO


                        If mCONCEPTOS("DVAC").Capturado Then
                            ' A captured entry whose Cap1 is 0 does not reset DVAC, so a Total
                            ' written earlier survives.
                            If mCONCEPTOS("DVAC").Cap1 <> 0 Then
                                mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                            End If

                        Else
                            mDIASV = mTRABAJADOR.DiasVacaciones
                            If mDIASV > 0 Then
                                mCONCEPTOS("DVAC").Total = mDIASV
                            End If
                        End If
                    End With 'mCONCEPTOS
                End With 'mPERIODO
            End With 'mTRABAJADO
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

    'DVIG DIAS TRABAJADOS
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vigency days (DVIG): the worked days minus vacation, DIASC, rest and DPXP days. The
        ' result is then capped for weekly periods and reduced by absences when vigency pay is
        ' off.
        Dim mDiasVigencia As Double = 0
        Dim mDiasAusentismo As Double = 0
        Try
            'SE INICIALIZAN LOS OBJETOS
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'SI DVIG ESTA CAPTURADO
                        If .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else


                            ' These totals must already be set by their own functions, such as
                            ' c_DIAS_DiasVacaciones and c_DDESC_DiasDescanso, for this subtraction
                            ' to use the period's values.
                            mDiasVigencia = (.Item("DVAC").Total + .Item("DIASC").Total + .Item("DDESC").Total + .Item("DPXP").Total)
                            mDiasAusentismo = (.Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total)

                            'DIAS NOMINA PRIMERA QUINCENA
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mDiasVigencia
                            ' A weekly period outside year end is capped at 6. For example, 7
                            ' worked days with no deductions gives 6.
                            If Mid$(mPERIODO.Categoria, 1, 1) = "S" And .Item("DVIG").Total > 6 And Not (mPERIODO.IsAnioFin) Then
                                .Item("DVIG").Total = 6
                            End If


                            If gPARAMS02.PagoVigencia = "NO" Then


                                ' At 6 or more absences in a weekly period outside year end, or 15
                                ' or more in a fortnightly one, DVIG becomes 0. Otherwise absences
                                ' are subtracted; for example, a week with 6 worked days and 2
                                ' absences gives 4.
                                If Mid$(mPERIODO.Categoria, 1, 1) = "S" And mDiasAusentismo >= 6 And Not (mPERIODO.IsAnioFin) Then
                                    .Item("DVIG").Total = 0
                                ElseIf Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mDiasAusentismo >= 15 Then
                                    .Item("DVIG").Total = 0
                                Else
                                    .Item("DVIG").Total -= mDiasAusentismo
                                End If
                                'Los trabajadores eventuales que laboran en la sucursal de Tenango de Doria deberán pagar 15 dias de nomina
                                If Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.SueldoDiario = gPARAMS02.SalarioMinimoZona And mTRABAJADOR.ClaveCompania = "003" And
                                    (mTRABAJADOR.ClaveSucursal = "042" Or mTRABAJADOR.ClaveSucursal = "043") Then
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mDiasVigencia

                                End If
                            End If

                            ' Any negative result from subtracting absences is raised to 0.
                            If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                        End If
                    End With 'mCONCEPTOS
                End With 'mPERIODO
            End With 'mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function



    'SEPD	SEPTIMO DIA (DVIG / 6 )
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim intCount As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The seventh-day share is one sixth of the day count. For example, DVIG 6
                        ' gives SEPD.Total 1, and DNOM 3 gives SEPD.Cap1 0.5.
                        Dim mSeptimoDia
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mSeptimoDia = .Item("DNOM").Total / 6
                        Else
                            mSeptimoDia = .Item("DVIG").Total / 6
                        End If

                        'CALCULAR SEPTIMO DIA
                        .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                        ' SEPD.Total always follows DVIG and SEPD.Cap1 always follows DNOM,
                        ' whatever the vigency-pay setting.
                        .Item("SEPD").Total = .Item("DVIG").Total / 6


                        ' With vigency pay off and fewer than 7 absence days, each listed day
                        ' count is scaled by 1.1666 in place. For example, 2 days become 2.3332,
                        ' and any count below 1, such as 0.5, becomes 0.
                        If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                            .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1, .Item("DIASF").Total * 1.1666, 0)
                            .Item("DIASM").Total = IIf(.Item("DIASM").Total >= 1, .Item("DIASM").Total * 1.1666, 0)
                            .Item("DIAST").Total = IIf(.Item("DIAST").Total >= 1, .Item("DIAST").Total * 1.1666, 0)
                            .Item("DIASO").Total = IIf(.Item("DIASO").Total >= 1, .Item("DIASO").Total * 1.1666, 0)
                            .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1, .Item("DIASP").Total * 1.1666, 0)
                            .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1, .Item("DIASR").Total * 1.1666, 0)
                            .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1, .Item("DIASS").Total * 1.1666, 0)
                            .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1, .Item("DIASC").Total * 1.1666, 0)
                            .Item("DDESC").Total = IIf(.Item("DDESC").Total >= 1, .Item("DDESC").Total * 1.1666, 0)
                            .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1, .Item("DIASX").Total * 1.1666, 0)
                            ' Each call rescales these Totals again, so running this function
                            ' twice compounds the factor.
                            .Item("DVAC").Total = IIf(.Item("DVAC").Total >= 1, .Item("DVAC").Total * 1.1666, 0)

                            ' DAUS is rebuilt from the scaled counts. DINCAP is added unscaled
                            ' because it is not in the list above.
                            .Item("DAUS").Total = (.Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total _
                                                        + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total _
                                                        + .Item("DIASR").Total + .Item("DIASS").Total)


                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            ' With vigency pay off and 7 or more absence days, DAUS is capped at 7
                            ' and the day counts are left unscaled. With vigency pay on, DAUS keeps
                            ' its value.
                            .Item("DAUS").Total = 7
                        End If

                    End With 'mCONCEPTOS
                End With 'mPERIODO
            End With 'mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'SE INICIALIZAN LOS OBJETOS
            With mTRABAJADOR
                With mCONCEPTOS
                    'SI  DEFINIDO
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With 'mCONCEPTOS
            End With 'mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    'DPE DIAS PERMISO ESPECIAL
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dtAusentimos As DataTable
        Dim mDPE As Integer
        Dim mRowsCount As DataRow()
        Dim mQuery As String
        Try
            'SE INICIALIZAN LOS OBJETOS
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'SE CUENTAN LOS DE LA BD
                        dtAusentimos = mTRABAJADOR.GetAusentismos()
                        If Not dtAusentimos Is Nothing Then
                            'SACAR LOS DIAS DE PERMISO ESPECIAL ENTRE FECHAS
                            mQuery = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & "#) AND " &
                                    "(fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                                    "(tipo_ausentismo IN ('PE'))"

                            mRowsCount = dtAusentimos.Select(mQuery)
                            mDPE = mRowsCount.Length
                        End If
                        mCONCEPTOS.Item("DPE").Total = mDPE
                    End With 'mPERIODO
                End With 'mCONCEPTOS
            End With 'mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    'Descanso DDESC
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'SE INICIALIZAN LOS OBJETOS
            With mCONCEPTOS
                ' Rest days are always taken from the worker; no captured value is consulted.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function


    'DINCAP
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'SE INICIALIZAN LOS OBJETOS
            With mCONCEPTOS
                ' As with DAUS, a nonzero Cap1 or the Capturado flag selects the captured value;
                ' otherwise the worker's DiasIncapacidad is used.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtFila As DataRow
            Dim dtFilas As DataRow()
            Dim mPROVISION_IIM As Double, mPROVISION_IMPF As Double, mPROVISION_IMPCV As Double
            Dim mDiasAusentismo As Integer, mDiasIncapacidad As Integer
            Dim mPROVISION_RCV As Double
            Dim mPROVISION_GAP As Double
            Dim mPROVISION_GIV As Double
            Dim mPROVISION_CV As Double
            Dim mPROVISION_APINF As Double
            Dim mFVCF As Double
            Dim mFQCP As Double
            Dim mFPT As Double
            Dim mFRCP As Double
            Dim mFIV As Double
            Dim mFACP As Double
            Dim mFCV As Double
            Dim mFGP As Double
            Dim mPROVISION_IVCV As Double
            Dim mFIVST As Double
            Dim mSMDF As Double
            Dim mDC As Double
            Dim mLimiteSue As Double
            Dim mSue As Double
            Dim mTRI As Double

            With mPERIODO
                With mCONCEPTOS
                    mSMDF = gPARAMS02.SalarioMinimoDf



                    ' Salary thresholds derive from the minimum wage: 25 times for the upper base
                    ' and 3 times for the excess base. For example, 100 gives 2500 and 300.
                    mSue = (mSMDF * 25)
                    mLimiteSue = (mSMDF * 3)

                    ' This takes the newest rate row dated on or before the period start. With no
                    ' row, every rate factor stays 0 and the rate-based parts are 0.
                    dtFilas = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dtFilas.Length > 0 Then
                        dtFila = dtFilas(0)
                        '"cfp" As Decimal
                        mFVCF = dtFila("cfp")
                        '"cpp" As Decimal
                        mFQCP = dtFila("cpp")
                        '"pdp" As Decimal
                        mFPT = dtFila("pdp")
                        '"crpp" As Decimal
                        mFRCP = dtFila("crpp")
                        '"ivp" As Decimal
                        mFIV = dtFila("ivp")
                        '"guard" As Decimal
                        mFACP = dtFila("guard")
                        '"ivst" As Decimal
                        mFIVST = dtFila("ivst")
                        '"retiro" As Decimal
                        mFCV = IIf(Not IsDBNull(dtFila("retiro")), dtFila("retiro"), 0)
                        '"cvp" As Decimal
                        mFGP = IIf(Not IsDBNull(dtFila("cvp")), dtFila("cvp"), 0)
                        '"APINF" As Decimal
                        mDC = IIf(Not IsDBNull(dtFila("APINF")), dtFila("APINF"), 0)
                    End If

                    mDiasAusentismo = .Item("DAUS").Total
                    mDiasIncapacidad = .Item("DINCAP").Total

                    ' The work-risk rate comes from the first employer-registration row for this
                    ' worker key, or 0 when there is none.
                    dtFilas = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

                    If dtFilas.Length > 0 Then
                        dtFila = dtFilas(0)
                        mTRI = dtFila("RIESGO_TRABAJO")
                    Else
                        mTRI = 0
                    End If
                    'IIM PROVISION
                    mPROVISION_IIM = mSMDF * (mPERIODO.Dias - mDiasIncapacidad) * (mFVCF / 100)
                    'PROVISION IMPF 
                    If mTRABAJADOR.SueldoIntegrado > mLimiteSue Then
                        ' Only salary above three minimum wages is charged. For example, 400 − 300
                        ' = 100, times 6 days times 1%, gives 6.
                        mPROVISION_IMPF = ((mTRABAJADOR.SueldoIntegrado - mLimiteSue) * (mPERIODO.Dias - mDiasIncapacidad) * (mFQCP / 100))
                    Else
                        mPROVISION_IMPF = 0
                    End If
                    'PROVISION PAT

                    mPROVISION_GAP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDiasIncapacidad) * (mFPT / 100)
                    'PROVISION GIV
                    mPROVISION_GIV = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDiasIncapacidad) * (mFRCP / 100))
                    'PROVISION RCV PROVISION
                    mPROVISION_RCV = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismo)) * (mTRI / 100))
                    'IMPCV PROVISION 
                    If mTRABAJADOR.SueldoIntegrado >= mSue Then
                        ' At or above 25 minimum wages, the base becomes the minimum wage times
                        ' the ivst factor instead of the worker's salary. The same switch applies
                        ' to the CV part below.
                        mPROVISION_IMPCV = ((mSMDF * mFIVST) * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismo)) * (mFIV / 100))
                    Else
                        mPROVISION_IMPCV = ((mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismo)) * (mFIV / 100)))
                    End If
                    'PROVISION IVCV PROVISION
                    mPROVISION_IVCV = ((mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismo)) * (mFACP / 100)))
                    'PROVISION CV
                    If mTRABAJADOR.SueldoIntegrado >= mSue Then
                        mPROVISION_CV = ((mSMDF * mFIVST) * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismo)) * (mFGP / 100))
                        'APORTACION INFONAVIT
                        mPROVISION_APINF = ((mSMDF * mFIVST) * (.Item("DNOM").Total + .Item("DPEND").Total) * (mDC / 100))
                    Else
                        mPROVISION_CV = ((mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismo)) * (mFGP / 100)))
                        'APORTACION INFONAVIT
                        mPROVISION_APINF = ((mTRABAJADOR.SueldoIntegrado * (.Item("DNOM").Total + .Item("DPEND").Total) * (mDC / 100)))
                    End If
                    ' PROIV and PROCV are also stored on their own, besides being included in the
                    ' eight-part PIMSP sum.
                    .Item("PROIV").Total = mPROVISION_IMPCV
                    .Item("PROCV").Total = mPROVISION_CV
                    .Item("PIMSP").Total = (mPROVISION_IIM + mPROVISION_IMPF + mPROVISION_GAP + mPROVISION_GIV + mPROVISION_RCV + mPROVISION_IMPCV + mPROVISION_IVCV + mPROVISION_CV)

                End With 'mCONCEPTOS
            End With 'mPERIODO
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'SE INICIALIZAN LOS OBJETOS
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDiasAusentimos As Integer
                    mDiasAusentimos = .Item("DAUS").Total
                    ' Integrated salary times the period days minus absences, times 5%. For
                    ' example, 300 × (7 − 1) × 0.05 = 90.
                    .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDiasAusentimos)) * 0.05
                End With 'mCONCEPTOS
            End With 'mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    Function c_PROAG_PROVISION_AGUINALDO_(
                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PROVISION AGUINALDO
            Dim PROAG As Double
            Dim mANIOS_LABORADOS As Integer
            Dim mDiasAguinaldo As Integer
            Dim dtFila As DataRow
            Dim dtFilas As DataRow()

            ' Completed years of service plus 1, so the first year is 1. Hired in December with
            ' the period ending in January gives 1.
            mANIOS_LABORADOS = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            With mTRABAJADOR
                ' The year-end bonus days come from the integration-factor row matching the worker
                ' type and the seniority year. The seniority is compared as a string.
                dtFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + .TipoTrabajador.Trim + "' AND antiguedad = '" & mANIOS_LABORADOS & "'")
            End With
            If dtFilas.Length > 0 Then
                dtFila = dtFilas(0)
                mDiasAguinaldo = dtFila("dias_aguinaldo")
                ' Bonus days per year are prorated by payable plus pending days at the daily wage.
                ' For example, 15 / 365 × 7 × 200 ≈ 57.53. With no matching row, PROAG is written
                ' as 0.
                PROAG = ((mDiasAguinaldo / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            'AGREGA CONCEPTO A LA COLECCION DE CONCEPTOS PROAG
            mCONCEPTOS.Item("PROAG").Total = PROAG
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
End Class
