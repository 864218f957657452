' Pieza de CLS_SOLVER con las deducciones que llaman sus pasos de cálculo.
' Cada miembro es la forma que comparten la mayoría de las clases de cliente de 002 con el mismo nombre,
' con las claves de concepto de este cliente.
Partial Public Class CLS_SOLVER

    ''' <summary>
    ''' Works out the total for concept "52". When the concept is captured, the first nonzero of
    ''' Cap1, Cap2 and Cap3 becomes the total, or 0 if all are zero. Otherwise the total is a sum of
    ''' five components, built from the integrated daily salary, the dbPORCIMSS rates in effect at
    ''' the period start, and the day counts held in other concepts. No return value is assigned, so
    ''' callers get Nothing and the result travels only through the concept totals.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_52_Imss
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCveCompania As String = ""
            Dim mTRABAJADOR_TMP As CLS_TRABAJADORc
            Dim mPERIODO_TMP As CLS_PERIODO
            Dim gdtCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS

            ' These locals point at the same objects as the parameters, so a write through one
            ' name is seen through the other.
            gdtCOL_CONCEPTO = mCONCEPTOS : mPERIODO_TMP = mPERIODO : mTRABAJADOR_TMP = mTRABAJADOR
            Dim SueldoMinimoZona, ImporteUMA As Double

            ImporteUMA = IIf(gdtCOL_CONCEPTO("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' This daily base feeds every cap and threshold below. It is the UMA when concept 52
            ' has AplicaUma "SI", and the DF minimum wage otherwise.
            SueldoMinimoZona = IIf(gdtCOL_CONCEPTO("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasdelMesNominal = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim DiasEnfermedadMaternidad, Dias_CtaInd, Dias_Moto, IncapacidadPersona, FactorObrero As Integer, FactorPatronAux, FactorObreroAux As Double, PrimaRgoTrabajo As Integer

            DiasEnfermedadMaternidad = gdtCOL_CONCEPTO("DVIG").Total + gdtCOL_CONCEPTO("DPXP").Total

            ' mCONCEPTO is the same "52" entry that the uncaptured branch later writes through
            ' mCONCEPTOS("52").
            mCONCEPTO = mCONCEPTOS.Item("52")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    ' A Cap1 capture also overwrites the DVIG total with the captured amount, so
                    ' anything that reads DVIG after this step sees that value instead of a day
                    ' count.
                    mCONCEPTOS.Item("DVIG").Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                ' Below this threshold the total is set to zero and the function leaves before
                ' "52A" is touched. For example, with SalarioMinimoDf at 100, an integrated salary
                ' under 104.52 gives 0.
                If mTRABAJADOR_TMP.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS.Item("52").Total = 0
                    Exit Function
                End If

                Dim dv As Double
                Dim dpt As Double
                Dim Patron1, Patron2, Patron3, Obrero As Double

                dv = (gdtCOL_CONCEPTO("DVAC").Total * gdtCOL_CONCEPTO("21").Total + gdtCOL_CONCEPTO("30").Total) / 365
                dpt = (gdtCOL_CONCEPTO("10").Total + gdtCOL_CONCEPTO("19").Total + gdtCOL_CONCEPTO("18").Total + gdtCOL_CONCEPTO("17").Total + gdtCOL_CONCEPTO("45").Total) / mTRABAJADOR_TMP.DiasTrabajados

                Dim sbc As Double

                ' sbc is the integrated daily salary, and it is the base for the three uncapped
                ' employer components.
                sbc = mTRABAJADOR.SueldoIntegrado

                ' Only the first row is used, which is the one with the latest FECHA not after the
                ' period's start.
                Dim filas As DataRow() = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                ' These rates stay 0 when no row qualifies or a column is DBNull. If no row is
                ' found at all, every component below works out to 0, and the stored total is 0.
                Dim Cuota_Patronal_Fija, PorcentajeCuotaPatronal2, PorcentajeCuotaPatronal3, PorcentajeCuotaObrero, CuotaPatronalTresSm As Double


                If filas.Length > 0 Then
                    Dim _fila As DataRow = filas(0)
                    Cuota_Patronal_Fija = IIf(Not IsDBNull(_fila.Item("cpt")), _fila.Item("cpt"), 0)
                    PorcentajeCuotaPatronal2 = IIf(Not IsDBNull(_fila.Item("pdt")), _fila.Item("pdt"), 0)
                    PorcentajeCuotaPatronal3 = IIf(Not IsDBNull(_fila.Item("crpt")), _fila.Item("crpt"), 0)
                    PorcentajeCuotaObrero = IIf(Not IsDBNull(_fila.Item("ivt")), _fila.Item("ivt"), 0)

                    CuotaPatronalTresSm = IIf(Not IsDBNull(_fila.Item("cvt")), _fila.Item("cvt"), 0)

                    ' PrimaRgoTrabajo and FactorObrero are Integer, so fractional column values
                    ' are rounded when assigned. Both act as multiples of the daily base that cap
                    ' the salary used in the two capped components.
                    PrimaRgoTrabajo = IIf(Not IsDBNull(_fila.Item("cvst")), _fila.Item("cvst"), 0)
                    FactorObrero = IIf(Not IsDBNull(_fila.Item("ivst")), _fila.Item("ivst"), 0)

                End If

                ' Dias_CtaInd adds the DVIG, DPEND, DVAC and DPXP day totals into an Integer.
                ' Dias_Moto takes the DAUS total. Patron1 to Patron3 use both counts, while the
                ' two capped components use only Dias_CtaInd.
                Dias_CtaInd = gdtCOL_CONCEPTO("DVIG").Total + gdtCOL_CONCEPTO("DPEND").Total + gdtCOL_CONCEPTO("DVAC").Total + gdtCOL_CONCEPTO("DPXP").Total
                Dias_Moto = gdtCOL_CONCEPTO("DAUS").Total
                IncapacidadPersona = gdtCOL_CONCEPTO("DINCAP").Total

                ' Only the part of sbc above three times the daily base is charged. For example,
                ' sbc 400, base 100, rate 1.1 and 15 days give (400 - 300) × 0.011 × 15 = 16.5. A
                ' salary under three times the base would go negative, so it is clamped to 0.
                Patron1 = (sbc - SueldoMinimoZona * 3) * (Cuota_Patronal_Fija / 100) * (Dias_CtaInd + Dias_Moto)
                If Patron1 < 0 Then Patron1 = 0

                ' Patron2 and Patron3 apply their rates to the whole sbc, with no cap.
                Patron2 = sbc * (PorcentajeCuotaPatronal2 / 100) * (Dias_CtaInd + Dias_Moto)
                Patron3 = sbc * (PorcentajeCuotaPatronal3 / 100) * (Dias_CtaInd + Dias_Moto)

                ' The salary used here is capped at FactorObrero times the base. For example, with
                ' a factor of 25 and a base of 100, an sbc of 3000 is charged as 2500 × rate ×
                ' days, while an sbc of 400 is charged as 400 × rate × days.
                If mTRABAJADOR.SueldoIntegrado >= FactorObrero * SueldoMinimoZona Then
                    FactorPatronAux = SueldoMinimoZona * (FactorObrero) * (PorcentajeCuotaObrero / 100) * (Dias_CtaInd)

                Else
                    FactorPatronAux = (mTRABAJADOR.SueldoIntegrado) * (PorcentajeCuotaObrero / 100) * (Dias_CtaInd)
                End If

                ' The same capping applies here, with PrimaRgoTrabajo as the multiple and the cvt
                ' rate.
                If mTRABAJADOR.SueldoIntegrado >= PrimaRgoTrabajo * SueldoMinimoZona Then
                    FactorObreroAux = SueldoMinimoZona * (PrimaRgoTrabajo) * (CuotaPatronalTresSm / 100) * (Dias_CtaInd)

                Else
                    FactorObreroAux = (mTRABAJADOR.SueldoIntegrado) * (CuotaPatronalTresSm / 100) * (Dias_CtaInd)
                End If

                If Patron1 < 0 Then
                    Patron1 = 0
                End If

                ' The five components are summed. "52A" is reset only in this computed branch; a
                ' captured "52" leaves "52A" as it was.
                mCONCEPTOS("52").Total = Patron1 + Patron2 + Patron3 + FactorPatronAux + FactorObreroAux
                mCONCEPTOS("52A").Total = 0
            End If

        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed. Totals written before the
            ' failure stay in place, and the caller continues.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "53" takes Cap1 and also writes Cap1 into "45", so a zero Cap1 zeroes both. An
    ''' uncaptured "53" copies the current "45" total, so "45" must already hold its value when this
    ''' runs. The With blocks do not change any reference, because every access is fully qualified.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53").Capturado Then

                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                            mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1

                        Else
                            mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("45").Total
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "54" with a nonzero Cap1 sets both "54" and "54A" to Cap1. A captured "54" with a
    ''' zero Cap1 leaves both totals unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then

                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If

                    Else

                        ' When uncaptured, "54" and "54A" both mirror the "42" total, so "42"
                        ' needs its value first. Payroll type 6 then zeroes both, and that
                        ' override wins because it comes after the copy.
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        If .TipoNomina = 6 Then 'Direccion de recursos humanos: Suspendio Fondo de Ahorro
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "55" takes Cap1. Otherwise the worker's basic kardex is loaded before
    ''' CalculaPensionAlimenticia is called. That call receives the PERC, 51, 51A, 52 and NOGR
    ''' totals as they stand at that moment, with six zero arguments between them. Those concepts
    ''' therefore need their final values for this period before this method runs.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave,
                                                                mPERIODO.TipoNomina, mPERIODO.Clave,
                                                                mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total,
                                                                mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total,
                                                                0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function

    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' mFonaCuota is declared outside the Try and starts at 0. A percentage credit with no
        ' matching discount-table row therefore yields a total of 0.
        Dim mFonaCuota As Double = 0
        Try

            With mPERIODO
                With mANUALES
                    With mTRABAJADOR
                        ' The month length is 30 for CategoriaFactor "C". Otherwise it is the
                        ' calendar length of the period start's month, so a February start gives
                        ' 28 or 29.
                        Dim mDiasMes As Double = IIf(.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                        Dim mFaltasInfonavit As Integer
                        Dim mDias As Double
                        Dim mDiasCalculo As Double
                        Dim mSQL As String
                        Dim mHISFaltas As Integer = 0

                        If mDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And .CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                            mHISFaltas = 1
                        End If

                        ' A captured "56" takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if
                        ' all three are zero.
                        With mCONCEPTOS.Item("56")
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
                                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then ' Se excluye a los trabajadores dado de baja no se les calcula el infonavit
                                    ' Only credit types 1 to 4 are computed. Any other type leaves
                                    ' the "56" total at whatever value it already held.
                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                        If mTRABAJADOR.InfonavitProporcional Then
                                            ' Contar los dias faltados por el trabajador. 
                                            ' Faltas sin goce , siniestro, incapacidad del patron , suspencion temporal IMSS
                                            mDiasCalculo = mTRABAJADOR.DiasCalculoInfonavit
                                            ' Each matching absence row (types F, O, P, R, S) and
                                            ' incapacity row (types I, M, T) between the credit
                                            ' start and the period end counts as one day. The
                                            ' worker key has its quotes doubled so that it fits
                                            ' inside the string literal.
                                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format$(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                            Dim mDt() As DataRow = gdtFALTAS.Select(mSQL)
                                            mFaltasInfonavit = mDt.Length

                                            mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format$(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format$(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                            mDt = gdtINCAPACIDADES.Select(mSQL)
                                            mFaltasInfonavit = mFaltasInfonavit + mDt.Length

                                            ' For example, 15 calculation days minus 2 absences
                                            ' and 1 incapacity leaves 12. The result is floored at
                                            ' 0, so a large absence count cannot produce a
                                            ' negative deduction.
                                            mDiasCalculo = mDiasCalculo - mFaltasInfonavit
                                            If mDiasCalculo <= 0 Then mDiasCalculo = 0
                                        Else
                                            ' Without proportional mode, the days are the sum of
                                            ' the DNOM, DVAC, DIASC, DPEND and SEPD totals.
                                            mDiasCalculo = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                                            'BUG_03740 700010 Se agregan los días de septimo cuando el parámetro esta activo, mHISFaltas = 1 cuando parámetro activo.
                                            mDiasCalculo = mDiasCalculo + mHISFaltas
                                        End If

                                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then ' Porcentaje
                                            ' Verificar si se otorgo antes del 30/1/1998 para aplicar reduccion de infonavit.
                                            If Not mTRABAJADOR.FechaOtorgamiento > "30/1/1998" Then
                                                ' The salary is expressed in multiples of the base,
                                                ' and the discount row whose range is above
                                                ' Rango_inferior and up to Rango_superior supplies
                                                ' the rate. For example, an integrated salary of 350
                                                ' with a base of 100 gives 3.5.
                                                Dim mSalarioMinimo As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                Dim mVsmTrabajador As Double
                                                mVsmTrabajador = mTRABAJADOR.SueldoIntegrado / mSalarioMinimo

                                                Dim mdatos As DataRow()
                                                mdatos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mVsmTrabajador & " AND Rango_superior >= " & mVsmTrabajador)
                                                If mdatos.Length > 0 Then
                                                    ' A credit value of 20, 25 or 30 picks the matching
                                                    ' table column. Any other value is used directly as
                                                    ' the rate.
                                                    If mTRABAJADOR.ValorCredito = 20 Then
                                                        mFonaCuota = mdatos(0).Item("20%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                        mFonaCuota = mdatos(0).Item("25%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                        mFonaCuota = mdatos(0).Item("30%")
                                                    Else
                                                        mFonaCuota = mTRABAJADOR.ValorCredito
                                                    End If
                                                End If
                                            Else
                                                mFonaCuota = mTRABAJADOR.ValorCredito
                                            End If

                                            ' The rate is a percentage of the salary for the
                                            ' counted days. For example, 20 × (400 × 12) / 100 =
                                            ' 960.
                                            .Total = mFonaCuota * (mTRABAJADOR.SueldoIntegrado * mDiasCalculo) / 100
                                            mDias = mTRABAJADOR.SueldoIntegrado * mDiasMes * (mFonaCuota / 100) ' -- REFERENCIA PARA EL REPORTE DE EXCESO.

                                        ElseIf mTRABAJADOR.TipoCredito = 2 Then ' cuota fija
                                            ' A fixed monthly amount is prorated over the month
                                            ' length. For example, 3100 / 31 × 15 = 1500.
                                            .Total = mTRABAJADOR.ValorCredito / mDiasMes * mDiasCalculo
                                            mDias = mTRABAJADOR.ValorCredito
                                            mDias = mDias / 30 * mDiasMes
                                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                            If gPARAMS02.FactorSubcidio > 0 Then
                                                Dim factorsubsidio As Object
                                                factorsubsidio = gPARAMS02.FactorSubcidio
                                                ' The amount is doubled to a bimonthly figure,
                                                ' spread over the period's Dias_Bim and multiplied
                                                ' by the counted days. For example, 100 × 15 × 2 /
                                                ' 61 × 15 ≈ 737.70.
                                                .Total = ((factorsubsidio * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * mDiasCalculo
                                                mDias = factorsubsidio * mTRABAJADOR.ValorCredito
                                                mDias = mDias / 30 * mDiasMes
                                            Else
                                                ' When FactorSubcidio is not positive, the same
                                                ' bimonthly formula uses the UMA or DF minimum wage
                                                ' instead, depending on the AplicaUma flag of "56".
                                                Dim mSalarioMinimoCiudad As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                .Total = mSalarioMinimoCiudad * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * mDiasCalculo
                                                mDias = mSalarioMinimoCiudad * mTRABAJADOR.ValorCredito
                                                mDias = mDias / 30 * mDiasMes
                                            End If
                                        End If

                                    End If
                                Else
                                    ' Reached when Tipo_mov_infonavit is 1, and the total is
                                    ' forced to 0.
                                    .Total = 0
                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

   ''' <summary>
   ''' "56A" is not checked for Capturado. The first nonzero of Cap1, Cap2 and Cap3 wins, and when
   ''' all three are zero the existing total is kept.
   ''' </summary>
   Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																			 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_56A_AJUSTE_INFONAVIT_
     Try

       With mCONCEPTOS
         If .Item("56A").Cap1 <> 0 Then
           .Item("56A").Total = .Item("56A").Cap1
         ElseIf .Item("56A").Cap2 <> 0 Then
           .Item("56A").Total = .Item("56A").Cap2
         ElseIf .Item("56A").Cap3 <> 0 Then
           .Item("56A").Total = .Item("56A").Cap3
         End If
       End With
     Catch ex As Exception
       MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
     End Try
   End Function

    ''' <summary>
    ''' A captured "58" takes Cap1, or 0 if Cap1 is zero. An uncaptured "58" gets the flat
    ''' CuotaSindicalMonto only for worker types "SA" and "SB", and any other type keeps its
    ''' previous total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' An uncaptured "58A" charges InscripcionSindical only to CategoriaFactor "S" workers whose
    ''' annual PERC accumulation is still zero. Once that accumulation is nonzero, the fee is no
    ''' longer applied.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " + ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Note: aqui emtra el comedor de empleados

        Try
            With mCONCEPTOS

                ' The total is reset first, so an uncaptured "59" always ends at 0.
                .Item("59").Total = 0

                If .Item("59").Capturado Then

                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1

                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is treated as a quantity priced at gPARAMS02.Alimentos. For
                        ' example, 10 × 35 = 350.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos

                    Else
                        .Item("59").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured "60" takes Cap1, or 0 if Cap1 is zero. When uncaptured, a CategoriaFactor "S"
    ''' worker with any DVIG, DVAC or DPEND days is charged the flat SeguroVidaSindicato amount. In
    ''' every other uncaptured case the previous total is kept.
    ''' </summary>
    Function d_60_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total > 0 Then
                            .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' "61" has no capture check and is overwritten on every run as Cap1 days of daily salary plus
    ''' the Cap2 amount. For example, 300 × 2 + 150 = 750. When both captures are zero, the total is
    ''' 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured "65A" is set, to Cap1 or 0. An uncaptured "65A" keeps its previous total.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' "65C" has no capture check. Cap1 is a number of days paid at the daily salary (for example,
    ''' 3 × 300 = 900), while Cap2 and Cap3 are plain amounts. When all three are zero, the total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65C").Cap1 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario
                    ElseIf mCONCEPTOS.Item("65C").Cap2 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap2
                    ElseIf mCONCEPTOS.Item("65C").Cap3 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " + ex.Message)
        End Try
    End Function

End Class
