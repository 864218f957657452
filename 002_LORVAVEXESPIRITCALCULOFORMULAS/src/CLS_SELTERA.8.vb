' Payroll formulas that each take a worker, a period and a concept collection keyed by short
' codes. Each reads totals that earlier formulas left in that collection and writes its own result
' back into it; the functions themselves return nothing. Order matters: the day counts DVAC and
' DPXP must be filled before DVIG subtracts them, and DVIG, DVAC, DPEND, DAUS and DINCAP must be
' set before concept 49 and the IMSS, INFONAVIT, aguinaldo and vacation provisions read them.
' Several day formulas let a captured value (Capturado/Cap1) override the computed one. Shared
' inputs are the global tables and gPARAMS02. Every method catches its own errors, shows them in a
' message box and does not rethrow, so a failure can leave the collection partly updated.
Imports LORVAVEX.ESPIRIT.PROCNASA
Imports LORVAVEX.ESPIRIT.MOD_RECIBOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.LOGIC


Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Rounds the net pay concept for the worker's payment type to whole units and moves the
    ''' leftover cents into REDO and then into DEDU, so the rounded net and the deductions still
    ''' reconcile.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cCONC As CLS_CONCEPTO

        Try
            cCOL_CONCEPTOS = mCONCEPTOS


            ' The payment type is trimmed and uppercased before comparing, so " efectivo "
            ' matches. Any value other than the three handled leaves every total unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim TotalOriginal As Double
                Dim TotalNuevo As Double

                ' Math.Round with no mode rounds halves to the even neighbour, so 1234.5 becomes
                ' 1234 while 1235.5 becomes 1236.
                TotalNuevo = Math.Round(cCOL_CONCEPTOS("TOTA").Total, 0)

                ' The leftover is old minus rounded, so it can be negative: 1234.56 rounds to 1235
                ' and leaves -0.44, while 1234.44 rounds to 1234 and leaves 0.44. Rounding to 2
                ' decimals trims floating-point noise from the subtraction.
                TotalOriginal = cCOL_CONCEPTOS("TOTA").Total - TotalNuevo
                TotalOriginal = Math.Round(TotalOriginal, 2)

                cCOL_CONCEPTOS("REDO").Total = TotalOriginal
                cCOL_CONCEPTOS("TOTA").Total = TotalNuevo

                cCONC = cCOL_CONCEPTOS("DEDU")
                ' REDO is overwritten but DEDU accumulates, so DEDU must already hold the other
                ' deductions when this runs.
                cCONC.Total += cCOL_CONCEPTOS("REDO").Total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim TotalOriginal As Double
                Dim TotalNuevo As Double

                TotalNuevo = Math.Round(cCOL_CONCEPTOS("CHEQ").Total, 0)

                TotalOriginal = cCOL_CONCEPTOS("CHEQ").Total - TotalNuevo
                TotalOriginal = Math.Round(TotalOriginal, 2)

                cCOL_CONCEPTOS("REDO").Total = TotalOriginal
                cCOL_CONCEPTOS("CHEQ").Total = TotalNuevo

                cCONC = cCOL_CONCEPTOS("DEDU")
                cCONC.Total += cCOL_CONCEPTOS("REDO").Total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                Dim TotalOriginal As Double
                Dim TotalNuevo As Double

                TotalNuevo = Math.Round(cCOL_CONCEPTOS("TARJ").Total, 0)

                TotalOriginal = cCOL_CONCEPTOS("TARJ").Total - TotalNuevo
                TotalOriginal = Math.Round(TotalOriginal, 2)

                cCOL_CONCEPTOS("REDO").Total = TotalOriginal
                cCOL_CONCEPTOS("TARJ").Total = TotalNuevo

                cCONC = cCOL_CONCEPTOS("DEDU")
                cCONC.Total += cCOL_CONCEPTOS("REDO").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds every concept listed in gPARAMS02.ConceptosPrevisionSocial into concept 49 and splits
    ''' that sum into an exempt part (EX49, added to EXEN) and a taxed part (added to PGR1). The
    ''' exempt cap is the minimum wage times the paid days, so DVIG, DVAC and DPEND must already be
    ''' computed.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO

        Dim Dias As Integer
        Dim SalarioMinimo As Double
        Dim Exento As Double
        Dim cCONC As CLS_CONCEPTO
        Dim limiteExento As Double

        Try
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCOL_CONCEPTOS = mCONCEPTOS

            ' The totals are Doubles but Dias is an Integer, so a fractional day sum is rounded to
            ' a whole number on assignment.
            Dias = cCOL_CONCEPTOS("DVIG").Total + cCOL_CONCEPTOS("DVAC").Total + cCOL_CONCEPTOS("DPEND").Total

            SalarioMinimo = GetSalarioMinimo_(cTRABAJADOR, cPERIODO)
            limiteExento = SalarioMinimo * Dias
            ' The cap is cut to whole units toward zero: a minimum wage of 172.87 over 15 days
            ' gives 2593.05, which becomes 2593.
            limiteExento = Decimal.Truncate(CDec(limiteExento))

            ' The loop adds onto whatever concept 49 already holds, so any amount placed in 49
            ' earlier is included in the split below.
            For Each ConceptoPrevisionSocial As Object In gPARAMS02.ConceptosPrevisionSocial
                cCOL_CONCEPTOS("49").Total += cCOL_CONCEPTOS.Item(ConceptoPrevisionSocial).Total
            Next

            ' Exempt is the smaller of the sum and the cap. With a cap of 2593, a sum of 3000
            ' gives 2593 exempt and 407 taxed, and a sum of 2000 is fully exempt.
            Exento = IIf(cCOL_CONCEPTOS("49").Total <= limiteExento, cCOL_CONCEPTOS("49").Total, limiteExento)

            cCOL_CONCEPTOS("EX49").Total = Exento
            cCONC = cCOL_CONCEPTOS("EXEN")
            cCONC.Total = cCONC.Total + cCOL_CONCEPTOS("EX49").Total

            ' PGR1 receives only the excess over the exempt part, which is 0 when the sum is under
            ' the cap.
            cCONC = cCOL_CONCEPTOS("PGR1")
            cCONC.Total = cCONC.Total + (cCOL_CONCEPTOS("49").Total - cCOL_CONCEPTOS("EX49").Total)

            cCOL_CONCEPTOS("49").Exento = Exento
            cCOL_CONCEPTOS("49").Gravado = (cCOL_CONCEPTOS("49").Total - cCOL_CONCEPTOS("49").Exento)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the vacation days in DVAC, either from the captured value or from the worker record.
    ''' DVIG reads DVAC, so this must run first.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasVacaciones As Integer

        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO

        Try
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO


            cCOL_CONCEPTOS = mCONCEPTOS

            If cCOL_CONCEPTOS("DVAC").Capturado Then
                ' A captured DVAC with Cap1 equal to 0 keeps its current Total instead of forcing
                ' it to 0.
                If Not cCOL_CONCEPTOS("DVAC").Cap1 = 0 Then
                    cCOL_CONCEPTOS("DVAC").Total = cCOL_CONCEPTOS("DVAC").Cap1
                End If
            Else
                ' When not captured, a worker value of 0 or less also leaves DVAC's Total as it
                ' was.
                DiasVacaciones = cTRABAJADOR.DiasVacaciones
                If DiasVacaciones > 0 Then
                    cCOL_CONCEPTOS("DVAC").Total = DiasVacaciones
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type PP inside the period window and stores the count in
    ''' DPXP, unless a value was captured. DVIG subtracts DPXP, so this must run before it.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim TotalDias As Integer
        Dim FechaInicial As Date
        Dim FechaFinal As Date
        Dim drAUSENTISMOS() As DataRow
        Dim FiltroAusentismos As String

        Try
            cTRABAJADOR = mTRABAJADOR
            cCOL_CONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            TotalDias = 0

            ' Unlike DVAC, a captured DPXP is copied even when Cap1 is 0.
            If cCOL_CONCEPTOS("DPXP").Capturado Then
                cCOL_CONCEPTOS("DPXP").Total = cCOL_CONCEPTOS("DPXP").Cap1
            Else
                ' A parameter of "A" selects the period's cut dates. Any other value selects the
                ' period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = cPERIODO.FechaCorteInicial
                    FechaFinal = cPERIODO.FechaCorteFinal
                Else
                    FechaInicial = cPERIODO.FechaInicial
                    FechaFinal = cPERIODO.FechaFinal
                End If

                'Se considera la nueva fecha del último movimiento
                If cTRABAJADOR.FechaUltimoMov >= FechaInicial And cTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = cTRABAJADOR.FechaUltimoMov

                ' If the worker's last movement falls inside the window, the window starts there.
                ' For a window from 01/03 to 15/03 and a movement on 10/03, only rows dated 10/03
                ' to 15/03 count.
                FiltroAusentismos = "(cve146='" & cTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                drAUSENTISMOS = gdtAUSENTISMOSc.Select(FiltroAusentismos)
                ' Each matching row counts as one day, and the count is written to both Cap1 and
                ' Total.
                TotalDias = drAUSENTISMOS.Length
                cCOL_CONCEPTOS("DPXP").Cap1 = TotalDias
                cCOL_CONCEPTOS("DPXP").Total = TotalDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes paid days in DVIG as the worker's worked days minus vacation and paternity-leave
    ''' days, unless a value was captured. The result is never left negative.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim cPERIODO As CLS_PERIODO

        Try
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCOL_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 is used even when the concept is not marked as captured.
            If cCOL_CONCEPTOS("DVIG").Cap1 <> 0 Or cCOL_CONCEPTOS("DVIG").Capturado Then
                cCOL_CONCEPTOS("DVIG").Total = cCOL_CONCEPTOS("DVIG").Cap1
            Else
                ' For 15 worked days, 3 vacation days and 2 leave days, DVIG is 15 - (3 + 2) = 10.
                cCOL_CONCEPTOS("DVIG").Total = cTRABAJADOR.DiasTrabajados - (cCOL_CONCEPTOS("DVAC").Total + cCOL_CONCEPTOS("DPXP").Total)
            End If

            ' The floor at 0 also applies to a captured value: 15 - (12 + 5) = -2 becomes 0, and
            ' so does a captured -1.
            If cCOL_CONCEPTOS("DVIG").Total < 0 Then
                cCOL_CONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the absence days in DAUS from Cap1 when it is nonzero or captured, otherwise from the
    ''' worker record. No lower bound is applied here.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc

        Try
            cTRABAJADOR = mTRABAJADOR
            cCOL_CONCEPTOS = mCONCEPTOS

            If cCOL_CONCEPTOS("DAUS").Cap1 <> 0 Or cCOL_CONCEPTOS("DAUS").Capturado Then
                cCOL_CONCEPTOS("DAUS").Total = cCOL_CONCEPTOS("DAUS").Cap1
            Else
                cCOL_CONCEPTOS("DAUS").Total = cTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type PE in the worker's own absence table whose date lies within the period's
    ''' start and end, and always overwrites DPE with that count.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dtAUSENTISMOS As DataTable
        Dim TotalDias As Integer
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim drAUSENTISMOS() As DataRow
        Dim FiltroAusentismos As String
        Dim cPERIODO As CLS_PERIODO
        Try
            cTRABAJADOR = mTRABAJADOR
            cCOL_CONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & cPERIODO.FechaInicial & "   FechaFinal : " & cPERIODO.FechaFinal)
            dtAUSENTISMOS = cTRABAJADOR.GetAusentismos

            ' When the worker has no absence table, TotalDias keeps its default of 0 and DPE
            ' becomes 0.
            If (Not dtAUSENTISMOS Is Nothing) Then
                ' Dates go in as #MM/dd/yyyy# literals, which DataTable.Select reads in
                ' month-first order.
                FiltroAusentismos = "(fecha_ausentismo>=#" & Format(cPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(cPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                drAUSENTISMOS = dtAUSENTISMOS.Select(FiltroAusentismos)
                TotalDias = drAUSENTISMOS.Length
            End If
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & cPERIODO.FechaInicial & "   FechaFinal : " & cPERIODO.FechaFinal & "  total: " & TotalDias)
            cCOL_CONCEPTOS("DPE").Total = TotalDias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC with no captured-value check.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            cCOL_CONCEPTOS = mCONCEPTOS
            cCOL_CONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim TotalDias As Integer
        Dim FechaInicial As Date
        Dim FechaFinal As Date
        Dim drINCAPACIDADES() As DataRow
        Dim FiltroIncapacidades As String

        Try
            cTRABAJADOR = mTRABAJADOR
            cCOL_CONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO

            TotalDias = 0

            If cCOL_CONCEPTOS("DINCAP").Capturado Then
                cCOL_CONCEPTOS("DINCAP").Total = cCOL_CONCEPTOS("DINCAP").Cap1
            ElseIf gPARAMS02.PagoVigencia.Trim = "NO" Then
                ' This parameter chooses between cut dates and period dates the same way as in the
                ' DPXP formula, and the window is narrowed to the last movement date in the same
                ' way.
                If gPARAMS02.TipoCorteIncapacidades.Trim = "A" Then
                    FechaInicial = cPERIODO.FechaCorteInicial
                    FechaFinal = cPERIODO.FechaCorteFinal
                Else
                    FechaInicial = cPERIODO.FechaInicial
                    FechaFinal = cPERIODO.FechaFinal
                End If
                'Se considera la nueva fecha del último movimiento
                If cTRABAJADOR.FechaUltimoMov >= FechaInicial And cTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = cTRABAJADOR.FechaUltimoMov

                FiltroIncapacidades = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I')"
                drINCAPACIDADES = gdtINCAPACIDADES.Select(FiltroIncapacidades)
                TotalDias = drINCAPACIDADES.Length

                ' Payroll type "1" caps the count at 6: 8 matching rows give 6, while any other
                ' payroll type keeps 8.
                If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And TotalDias > 6 Then TotalDias = 6

                cCOL_CONCEPTOS("DINCAP").Cap1 = TotalDias
                cCOL_CONCEPTOS("DINCAP").Total = TotalDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Estimates the employer's IMSS contributions from dated rate percentages, the worker's
    ''' integrated salary and the period days net of incapacity (and, for some branches, absence).
    ''' It writes the invalidity and retirement parts to PROIV and PROCV and the sum to PIMSP. DAUS,
    ''' DINCAP and the paid-day concepts must already be set.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO

        'Porcentajes
        Dim PAR As Double
        Dim PorcExcedente As Double
        Dim PorcPrestDinero As Double
        Dim PorcGastosMedicos As Double
        Dim PorcInvalidezVida As Double
        Dim PorcGuarderias As Double
        Dim PorcRetiro As Double
        Dim PorcCesantiaVejez As Double
        Dim PorcRiesgoTrabajo As Double
        Dim APINF As Double
        Dim SIVST As Double

        'Importes
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim PrestDinero As Double
        Dim GastosMedicos As Double
        Dim RiesgoTrabajo As Double
        Dim InvalidezVida As Double
        Dim Guarderias As Double
        Dim CesantiaVejez As Double
        Dim ImporteAPINF As Double

        Dim DiasAust As Integer
        Dim DiasIncap As Integer
        Dim drPORCIMSS() As DataRow

        Dim SalarioMinimoDf As Double

        Dim TopeEnfermedad As Double
        Dim TopeExcedente As Double


        Try
            cPERIODO = mPERIODO
            cCOL_CONCEPTOS = mCONCEPTOS

            SalarioMinimoDf = gPARAMS02.SalarioMinimoDf

            ' With a minimum wage of 100, the upper salary threshold is 2500 and the excess
            ' threshold is 300.
            TopeEnfermedad = SalarioMinimoDf * 25.0
            TopeExcedente = SalarioMinimoDf * 3.0

            ' Sorted newest first, so row 0 holds the latest rates dated on or before the
            ' period's start. With no row, every rate stays 0.
            drPORCIMSS = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            ' The first seven rates go through CDbl without a null check. The columns retiro, cvp
            ' and APINF fall back to 0 when null.
            If drPORCIMSS.Length > 0 Then
                With drPORCIMSS(0)
                    PAR = CDbl(.Item("cfp"))  'Cuota fija
                    PorcExcedente = CDbl(.Item("cpp")) 'Excedente de 3 SMDF
                    PorcPrestDinero = CDbl(.Item("pdp"))  'Prestaciones en dinero
                    PorcGastosMedicos = CDbl(.Item("crpp")) 'Gastos médicos pensionados
                    PorcInvalidezVida = CDbl(.Item("ivp"))  'Invalidez y vida
                    PorcGuarderias = CDbl(.Item("guard")) 'Guarderías
                    SIVST = CDbl(.Item("ivst"))
                    PorcRetiro = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                    PorcCesantiaVejez = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)  'Cesantía y vejez
                    APINF = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)
                End With
            End If

            DiasAust = cCOL_CONCEPTOS("DAUS").Total
            DiasIncap = cCOL_CONCEPTOS("DINCAP").Total

            ' The work-risk rate comes from the first employer-registration row for this worker
            ' and is 0 when there is none. The rate array variable is reused for this lookup.
            drPORCIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If drPORCIMSS.Length > 0 Then
                With drPORCIMSS(0)
                    PorcRiesgoTrabajo = CDbl(.Item("RIESGO_TRABAJO"))  'Riesgo de trabajo
                End With
            Else
                PorcRiesgoTrabajo = 0.0
            End If

            ' With a minimum wage of 100, 15 period days, 2 incapacity days and a rate of 20, the
            ' fixed fee is 100 * 13 * 0.20 = 260.
            CuotaFija = SalarioMinimoDf * (cPERIODO.Dias - DiasIncap) * (PAR / 100.0) 'Cuota Fija

            ' Only the salary above the threshold is charged: a salary of 500 against a threshold
            ' of 300 at rate 1.1 over 13 days gives 200 * 13 * 0.011 = 28.6.
            If mTRABAJADOR.SueldoIntegrado > TopeExcedente Then
                Excedente = (mTRABAJADOR.SueldoIntegrado - TopeExcedente) * (cPERIODO.Dias - DiasIncap) * (PorcExcedente / 100.0) 'Excedente 3SMDF
            Else
                Excedente = 0
            End If

            ' These two branches, like the fixed fee and the excess, subtract only incapacity
            ' days. Work risk, invalidity, childcare and retirement subtract absence days too, so
            ' with 1 absence day they use 12 days instead of 13.
            PrestDinero = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - DiasIncap) * (PorcPrestDinero / 100.0)  'Prestaciones en Dinero
            GastosMedicos = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - DiasIncap) * (PorcGastosMedicos / 100.0)  'Gastos Médicos
            RiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (DiasIncap + DiasAust)) * (PorcRiesgoTrabajo / 100.0) 'Riesgo de trabajo
            ' At or above the upper threshold, the salary base becomes the minimum wage times the
            ' ivst rate column instead of the worker's integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= TopeEnfermedad Then
                InvalidezVida = SalarioMinimoDf * SIVST * (cPERIODO.Dias - (DiasIncap + DiasAust)) * (PorcInvalidezVida / 100.0) 'Invalidez y vida
            Else
                InvalidezVida = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (DiasIncap + DiasAust)) * (PorcInvalidezVida / 100.0) 'Invalidez y vida
            End If

            Guarderias = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (DiasIncap + DiasAust)) * (PorcGuarderias / 100.0) 'Guarderías

            If mTRABAJADOR.SueldoIntegrado >= TopeEnfermedad Then
                CesantiaVejez = SalarioMinimoDf * SIVST * (cPERIODO.Dias - (DiasIncap + DiasAust)) * (PorcCesantiaVejez / 100.0) 'Cesantía y vejez
                ImporteAPINF = SalarioMinimoDf * SIVST * (cCOL_CONCEPTOS("DVIG").Total + cCOL_CONCEPTOS("DVAC").Total + cCOL_CONCEPTOS("DPEND").Total) * (APINF / 100.0)
            Else
                CesantiaVejez = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (DiasIncap + DiasAust)) * (PorcCesantiaVejez / 100.0) 'Cesantía y vejez
                ImporteAPINF = mTRABAJADOR.SueldoIntegrado * (cCOL_CONCEPTOS("DVIG").Total + cCOL_CONCEPTOS("DVAC").Total + cCOL_CONCEPTOS("DPEND").Total) * (APINF / 100.0)
            End If
            ' Only the invalidity and retirement parts are stored separately. The other parts
            ' reach the collection only through the PIMSP sum.
            cCOL_CONCEPTOS("PROIV").Total = InvalidezVida
            cCOL_CONCEPTOS("PROCV").Total = CesantiaVejez

            ' PIMSP is the plain sum of the eight parts, with no rounding.
            cCOL_CONCEPTOS("PIMSP").Total = CuotaFija + Excedente + PrestDinero + GastosMedicos + RiesgoTrabajo + InvalidezVida + Guarderias + CesantiaVejez

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provisions INFONAVIT as the integrated salary times the period days net of absence, times
    ''' 0.05: a salary of 500 over 15 days with 1 absence day gives 500 * 14 * 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim DiasAust As Integer
        Try
            cTRABAJADOR = mTRABAJADOR
            cCOL_CONCEPTOS = mCONCEPTOS

            DiasAust = cCOL_CONCEPTOS("DAUS").Total
            ' Unlike the IMSS provision, incapacity days are not subtracted here.
            cCOL_CONCEPTOS("PINFP").Total = cTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasAust) * (0.05)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Provisions the year-end bonus in proportion to the days paid this period, using the bonus
    ''' days that the integration table gives for the worker type and seniority year.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim antiguedad As Integer
        Dim dias_aguinaldo As Integer
        Dim monto_aguinaldo As Double
        Dim drINTEGRATION() As DataRow

        Try
            cCOL_CONCEPTOS = mCONCEPTOS
            ' Only full years served count, and the +1 makes the first year 1. A worker hired
            ' in December with the period ending the next January gets 0 + 1 = 1.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Seniority is compared against a quoted value, so the column's text or numeric form
            ' must match the quoted integer.
            drINTEGRATION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If drINTEGRATION.Length > 0 Then
                dias_aguinaldo = CInt(drINTEGRATION(0).Item("dias_aguinaldo"))
                ' With 15 bonus days, 15 paid days and a daily salary of 300, the amount is 15 /
                ' 365 * 15 * 300 ≈ 184.93.
                monto_aguinaldo = dias_aguinaldo / 365.0 * (cCOL_CONCEPTOS("DVIG").Total + cCOL_CONCEPTOS("DVAC").Total + cCOL_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            ' When no table row matches, monto_aguinaldo keeps its default of 0 and PROAG is set
            ' to 0.
            cCOL_CONCEPTOS("PROAG").Total = monto_aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same seniority lookup and formula as the PROAG provision but writes the amount to
    ''' AGUI. With no matching row, AGUI is set to 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim antiguedad As Integer
        Dim dias_aguinaldo As Integer
        Dim monto_aguinaldo As Double
        Dim drCONSTRUCC() As DataRow

        Try
            cCOL_CONCEPTOS = mCONCEPTOS
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drCONSTRUCC = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If drCONSTRUCC.Length > 0 Then
                dias_aguinaldo = CInt(drCONSTRUCC(0).Item("dias_aguinaldo"))
                monto_aguinaldo = dias_aguinaldo / 365.0 * (cCOL_CONCEPTOS("DVIG").Total + cCOL_CONCEPTOS("DVAC").Total + cCOL_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            cCOL_CONCEPTOS("AGUI").Total = monto_aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Provisions vacation pay in proportion to the days paid, taking the vacation days for the
    ''' worker type and seniority year from the integration table. With no matching row, PVAC is set
    ''' to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim antiguedad As Integer
        Dim dias_vacaciones As Integer
        Dim monto_vacaciones As Double
        Dim drCONSTRUCC() As DataRow

        Try
            cCOL_CONCEPTOS = mCONCEPTOS
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drCONSTRUCC = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If drCONSTRUCC.Length > 0 Then
                dias_vacaciones = CInt(drCONSTRUCC(0).Item("dias_vacaciones"))
                ' With 12 vacation days, 15 paid days and a daily salary of 300, the amount is 12
                ' / 365 * 15 * 300 ≈ 147.95.
                monto_vacaciones = dias_vacaciones / 365.0 * (cCOL_CONCEPTOS("DVIG").Total + cCOL_CONCEPTOS("DVAC").Total + cCOL_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            cCOL_CONCEPTOS("PVAC").Total = monto_vacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

End Class
