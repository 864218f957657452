' Computes payroll concept values for one worker and one period, reading and writing totals in a
' shared concept collection keyed by codes such as DIASF, DVIG or PIMSP. The absence counters
' filter in-memory DataTables from MOD_TABLAS by worker key, date window and row type. The day
' methods derive worked days, and the provision methods turn those day totals, the salary and rate
' rows into amounts. Call order matters because the collection is shared state: DVIG reads DVAC
' and DPXP, DAUS and DINCAP then subtract from DVIG, and the later methods read DVIG, DVAC, DPEND,
' DAUS and DINCAP. Every method catches its own exceptions and shows a message box instead of
' rethrowing, so totals written before a failure stay in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts unjustified absences (rows of type 'F' in gdtFALTAS) for the worker inside the period
    ''' window, unless DIASF was captured by hand, and stores the count in both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Acumulado As Integer = 0
            ' A captured concept skips the lookup entirely; its Cap1 becomes the Total, as done in
            ' the Else branch.
            If Not CONCEPTOS.Item("DIASF").Capturado Then
                Dim r() As DataRow
                Dim MiSQL As String
                Dim FechaIlegal As Boolean
                Dim FechaInicio As Date
                Dim FechaFin As Date
                ' Mode "A" counts absences between the period's cut-off dates; any other value
                ' uses the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicio = PERIODO.FechaCorteInicial
                    FechaFin = PERIODO.FechaCorteFinal
                Else
                    FechaInicio = PERIODO.FechaInicial
                    FechaFin = PERIODO.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, counting starts at that
                ' movement instead. For example, with a window from day 1 to day 15 and a last
                ' movement on day 10, only rows dated from day 10 to day 15 are counted.
                FechaIlegal = TRABAJADOR.FechaUltimoMov >= FechaInicio And TRABAJADOR.FechaUltimoMov <= FechaFin
                If FechaIlegal Then
                    FechaInicio = TRABAJADOR.FechaUltimoMov
                End If
                ' DataTable filter expression: dates go between # signs in month/day/year order,
                ' and the worker key is trimmed so it matches the stored key.
                MiSQL = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                    & "(fha194>=#" & Format(FechaInicio, "MM/dd/yyyy") & "# and " _
                    & "fha194<=#" & Format(FechaFin, "MM/dd/yyyy") & "#) and " _
                    & "(tipo ='F')"
                r = MOD_TABLAS.gdtFALTAS.Select(MiSQL)
                ' One row is counted as one day, so the result is a whole number of days.
                Acumulado = r.Length
                ' Payroll type "1" is capped at 6 days; for example, 8 matching rows give 6, while
                ' 4 rows stay 4.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Acumulado > 6 Then Acumulado = 6
                CONCEPTOS.Item("DIASF").Cap1 = Acumulado
                CONCEPTOS.Item("DIASF").Total = Acumulado
            Else
                CONCEPTOS.Item("DIASF").Total = CONCEPTOS.Item("DIASF").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same window, last-movement and capture logic as c_DIASF_DiasFaltaInjustificada, but it
    ''' counts rows of type 'PP' in gdtAUSENTISMOSc and applies no cap. DVIG later subtracts this
    ''' Total, so this method has to run before c_DVIG_DiasTrabajados.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Acumulado As Integer = 0
            If Not CONCEPTOS.Item("DPXP").Capturado Then
                Dim r() As DataRow
                Dim MiSQL As String
                Dim FechaIlegal As Boolean
                Dim FechaInicio As Date
                Dim FechaFin As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicio = PERIODO.FechaCorteInicial
                    FechaFin = PERIODO.FechaCorteFinal
                Else
                    FechaInicio = PERIODO.FechaInicial
                    FechaFin = PERIODO.FechaFinal
                End If
                FechaIlegal = TRABAJADOR.FechaUltimoMov >= FechaInicio And TRABAJADOR.FechaUltimoMov <= FechaFin
                If FechaIlegal Then
                    FechaInicio = TRABAJADOR.FechaUltimoMov
                End If
                MiSQL = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                    & "(fha194>=#" & Format(FechaInicio, "MM/dd/yyyy") & "# and " _
                    & "fha194<=#" & Format(FechaFin, "MM/dd/yyyy") & "#) and " _
                    & "(tipo ='PP')"
                r = MOD_TABLAS.gdtAUSENTISMOSc.Select(MiSQL)
                Acumulado = r.Length
                CONCEPTOS.Item("DPXP").Cap1 = Acumulado
                CONCEPTOS.Item("DPXP").Total = Acumulado
            Else
                CONCEPTOS.Item("DPXP").Total = CONCEPTOS.Item("DPXP").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same window, last-movement and capture logic as c_DIASF_DiasFaltaInjustificada, counting
    ''' rows of type 'R' in gdtAUSENTISMOSc with no cap.
    ''' </summary>
    Public Overridable Function c_RETA_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Acumulado As Integer = 0
            If Not CONCEPTOS.Item("RETA").Capturado Then
                Dim r() As DataRow
                Dim MiSQL As String
                Dim FechaIlegal As Boolean
                Dim FechaInicio As Date
                Dim FechaFin As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicio = PERIODO.FechaCorteInicial
                    FechaFin = PERIODO.FechaCorteFinal
                Else
                    FechaInicio = PERIODO.FechaInicial
                    FechaFin = PERIODO.FechaFinal
                End If
                FechaIlegal = TRABAJADOR.FechaUltimoMov >= FechaInicio And TRABAJADOR.FechaUltimoMov <= FechaFin
                If FechaIlegal Then
                    FechaInicio = TRABAJADOR.FechaUltimoMov
                End If
                MiSQL = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                    & "(fha194>=#" & Format(FechaInicio, "MM/dd/yyyy") & "# and " _
                    & "fha194<=#" & Format(FechaFin, "MM/dd/yyyy") & "#) and " _
                    & "(tipo ='R')"
                r = MOD_TABLAS.gdtAUSENTISMOSc.Select(MiSQL)
                Acumulado = r.Length
                CONCEPTOS.Item("RETA").Cap1 = Acumulado
                CONCEPTOS.Item("RETA").Total = Acumulado
            Else
                CONCEPTOS.Item("RETA").Total = CONCEPTOS.Item("RETA").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("c_RETA_Retardos : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits concept 49 into an exempt part, capped at the minimum wage times the paid days, and a
    ''' taxed part. It also feeds the running exempt (EXEN) and taxed (PGR1) totals, so it must run
    ''' after DVIG, DVAC and DPEND are final.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim AcumuladoExento As Double
            Dim SueldoMinimo As Double
            Dim DiasMaximo As Integer
            Dim SueldoMinimoMaximo As Double
            Dim ItemPre As Object
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Paid days are worked days plus vacation days plus the DPEND days; for example, 12 +
            ' 3 + 0 = 15.
            DiasMaximo = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total
            SueldoMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            SueldoMinimoMaximo = SueldoMinimo * DiasMaximo
            ' Drops the fractional part of the cap, so 1500.75 becomes 1500.
            SueldoMinimoMaximo = Convert.ToDouble(Decimal.Truncate(SueldoMinimoMaximo))
            ' Adds each configured concept's Total onto concept 49's existing Total without
            ' resetting it first, so running this method again adds the same amounts a second
            ' time.
            For Each ItemPre In gPARAMS02.ConceptosPrevisionSocial
                CONCEPTOS.Item("49").Total += CONCEPTOS.Item(ItemPre).Total
            Next
            ' The exempt amount is the lower of the total and the cap. For example, with a minimum
            ' wage of 100 and 15 days, the cap is 1500; a total of 1800 gives 1500 exempt and 300
            ' taxed, while a total of 900 is fully exempt.
            AcumuladoExento = IIf(CONCEPTOS.Item("49").Total <= SueldoMinimoMaximo, CONCEPTOS.Item("49").Total, SueldoMinimoMaximo)
            CONCEPTOS.Item("EX49").Total = AcumuladoExento
            ' EXEN and PGR1 are accumulators shared with other concepts, so they receive
            ' increments here rather than being overwritten.
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX49").Total
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("49").Total - CONCEPTOS.Item("EX49").Total
            CONCEPTOS.Item("49").Exento = AcumuladoExento
            CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets vacation days from the captured value, or else from the worker record. DVIG subtracts
    ''' this Total, so this method must run before c_DVIG_DiasTrabajados.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Dias As Integer = 0
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured value of 0 leaves Total as it was rather than writing 0.
            If CONCEPTOS.Item("DVAC").Capturado Then
                If CONCEPTOS.Item("DVAC").Cap1 <> 0 Then CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
            Else
                ' Only a positive day count from the worker record is written; 0 or a negative
                ' value leaves Total unchanged.
                Dias = TRABAJADOR.DiasVacaciones
                If Dias > 0 Then
                    CONCEPTOS.Item("DVAC").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives worked days with this precedence: a nonzero or captured DVIG Cap1 wins, then a
    ''' captured concept 50 fixes the value at 15, and otherwise the days come from the worker
    ''' record net of vacation and paternity days.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Dias As Integer = 0
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DVIG").Cap1 <> 0 Or CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            ElseIf CONCEPTOS.Item("50").Capturado Then
                CONCEPTOS.Item("DVIG").Total = 15
            Else
                ' Each remaining branch gives the same result: worked days minus DVAC minus DPXP.
                ' For example, 15 - 3 - 2 = 10.
                If gPARAMS02.PagoConfianza Then
                    If (TRABAJADOR.TipoTrabajador.Trim = "CA" Or TRABAJADOR.TipoTrabajador.Trim = "CAA") And PERIODO.IsMesFin Then
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS.Item("DVIG").Total = (TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total - CONCEPTOS.Item("DPXP").Total)
                        Else
                            CONCEPTOS.Item("DVIG").Total = (TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total - CONCEPTOS.Item("DPXP").Total)
                        End If
                    Else
                        CONCEPTOS.Item("DVIG").Total = (TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total - CONCEPTOS.Item("DPXP").Total)
                    End If
                Else
                    CONCEPTOS.Item("DVIG").Total = (TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total - CONCEPTOS.Item("DPXP").Total)
                End If
            End If
            ' Clamps the result at 0, so 15 days with 12 vacation days and 5 paternity days gives
            ' 0, not -2.
            If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets absence days. A captured or nonzero Cap1 is added to the worker's recorded absences and
    ''' is also taken off DVIG, so this method must run after c_DVIG_DiasTrabajados.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DAUS").Cap1 <> 0 Or CONCEPTOS.Item("DAUS").Capturado Then
                ' For example, Cap1 = 2 and 1 recorded absence give a Total of 3, and DVIG drops
                ' by 2, not 3. No clamp follows this subtraction, so DVIG can fall below 0 here.
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DAUS").Cap1 + TRABAJADOR.DiasAusentismo
                CONCEPTOS.Item("DVIG").Total -= CONCEPTOS.Item("DAUS").Cap1
            Else
                CONCEPTOS.Item("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC with no capture check.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            CONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets incapacity days from Cap1 when captured or nonzero, taking those days off DVIG, or else
    ''' from the worker record; it must therefore run after c_DVIG_DiasTrabajados.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DINCAP").Cap1 <> 0 Or CONCEPTOS.Item("DINCAP").Capturado Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
                CONCEPTOS.Item("DVIG").Total -= CONCEPTOS.Item("DINCAP").Cap1
            Else
                CONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the employer's social security cost for the period as a sum of components. Each
    ''' component is a daily base times a day count times a rate, where each rate is stored as a
    ''' percentage and divided by 100. The rates come from the newest rate row in dbPORCIMSS and the
    ''' worker's risk premium from gdtREgPATRONALES.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rTABLA As DataRow

            Dim rPORCIMSS() As DataRow
            Dim TablaPORCIMSS As DataTable
            Dim rREGPATRONALES() As DataRow

            Dim FDV As Double
            Dim FDT As Double
            Dim MiSQL As String
            Dim SB1 As Double
            Dim SB3 As Double
            Dim DT As Double
            Dim DV As Double
            Dim FLIMITESBC_SMG As Double
            Dim FLIMITESBC_SMT As Double
            Dim FCUOTA_FIJA As Double
            Dim FEXCEDEN As Double
            Dim FNOEXCEDEN As Double
            Dim APINF As Double
            Dim FRT As Double
            Dim FRV As Double
            Dim SMG As Double
            Dim FPRIMA_IMSS As Double
            Dim RT As Double
            Dim RV As Double
            Dim PIMSP_RT As Double
            Dim PROIV As Double
            Dim PROIG As Double
            Dim PROCV As Double
            Dim PIMSP_CV As Double


            SMG = gPARAMS02.SalarioMinimoDf
            ' Two salary thresholds derived from the minimum wage: 25 times and 3 times. For
            ' example, a minimum wage of 100 gives 2500 and 300.
            FLIMITESBC_SMG = SMG * 25
            FLIMITESBC_SMT = SMG * 3

            ' Formats the date with the invariant culture, so the slashes stay literal whatever
            ' the machine's regional settings are.
            MiSQL = "FECHA<=#" & PERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
            TablaPORCIMSS = MOD_TABLAS.dbPORCIMSS
            ' Takes the most recent rate row dated on or before the period's start. With no row,
            ' every rate stays 0 and all contributions come out 0.
            rPORCIMSS = TablaPORCIMSS.Select(MiSQL, "FECHA DESC")
            If rPORCIMSS.Length > 0 Then
                rTABLA = rPORCIMSS(0)
                ' These columns are converted without a DBNull check; a null value throws and
                ' lands in the Catch, which leaves PIMSP, PROIV and PROCV unwritten.
                FCUOTA_FIJA = rTABLA.Item("cfp")
                FEXCEDEN = rTABLA.Item("cpp")
                FNOEXCEDEN = rTABLA.Item("pdp")
                RV = rTABLA.Item("crpp")
                FDV = rTABLA.Item("ivp")
                APINF = rTABLA.Item("guard")
                FRV = rTABLA.Item("ivst")
                ' Only these three columns fall back to 0 when null.
                RT = IIf(Not IsDBNull(rTABLA.Item("retiro")), rTABLA.Item("retiro"), 0)
                FRT = IIf(Not IsDBNull(rTABLA.Item("cvp")), rTABLA.Item("cvp"), 0)
                FDT = IIf(Not IsDBNull(rTABLA.Item("APINF")), rTABLA.Item("APINF"), 0)

            End If


            Dim DIAS_IC As Integer
            Dim DIAS_AU As Integer

            DIAS_AU = CONCEPTOS.Item("DAUS").Total
            DIAS_IC = CONCEPTOS.Item("DINCAP").Total


            ' Uses the first registration row found for the worker; with none, the risk premium is
            ' 0 and PIMSP_RT comes out 0.
            rREGPATRONALES = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rREGPATRONALES.Length > 0 Then
                rTABLA = rREGPATRONALES(0)
                FPRIMA_IMSS = rTABLA.Item("RIESGO_TRABAJO")
            Else
                FPRIMA_IMSS = 0
            End If


            ' The fixed-fee, excess, DT and DV components subtract only incapacity days. The risk,
            ' PROIV, PROIG and PROCV components subtract both incapacity and absence days.
            SB1 = SMG * (PERIODO.Dias - DIAS_IC) * (FCUOTA_FIJA / 100)


            ' Only the part of the integrated salary above 3 times the minimum wage is charged.
            ' For example, a salary of 400 with a threshold of 300 over 14 days gives (400 - 300)
            ' * 14 * FEXCEDEN / 100.
            If TRABAJADOR.SueldoIntegrado > FLIMITESBC_SMT Then
                SB3 = ((TRABAJADOR.SueldoIntegrado - FLIMITESBC_SMT) * (PERIODO.Dias - DIAS_IC)) * ((FEXCEDEN) / 100)
            Else
                SB3 = 0
            End If

            DT = ((TRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - DIAS_IC)) * ((FNOEXCEDEN) / 100)
            DV = ((TRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - DIAS_IC)) * ((RV) / 100)
            PIMSP_RT = (TRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (DIAS_IC + DIAS_AU))) * (FPRIMA_IMSS / 100)


            ' At or above 25 times the minimum wage, the base becomes SMG * FRV instead of the
            ' worker's integrated salary.
            If TRABAJADOR.SueldoIntegrado >= FLIMITESBC_SMG Then
                PROIV = SMG * FRV * (PERIODO.Dias - (DIAS_IC + DIAS_AU)) * (FDV / 100)
            Else
                PROIV = (TRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - (DIAS_IC + DIAS_AU)) * (FDV / 100)
            End If


            PROIG = ((TRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - (DIAS_IC + DIAS_AU))) * ((APINF) / 100)

            If TRABAJADOR.SueldoIntegrado >= FLIMITESBC_SMG Then
                PROCV = (SMG * FRV * (PERIODO.Dias - (DIAS_IC + DIAS_AU)) * (FRT / 100))
                PIMSP_CV = (SMG * FRV * (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total) * (FDT / 100))
            Else
                PROCV = ((TRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - (DIAS_IC + DIAS_AU)) * (FRT / 100))
                PIMSP_CV = ((TRABAJADOR.SueldoIntegrado) * (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total) * (FDT / 100))
            End If


            CONCEPTOS.Item("PROIV").Total = PROIV   'ProvisionImssInvVej_Mensual
            CONCEPTOS.Item("PROCV").Total = PROCV   'ProvisionImssCesantiaVejez_Mensual
            ' PIMSP is the sum of SB1, SB3, DT, DV, PIMSP_RT, PROIV, PROIG and PROCV. PROIV and
            ' PROCV are also stored on their own concepts above.
            CONCEPTOS.Item("PIMSP").Total = SB1 + SB3 + DT + DV + PIMSP_RT + PROIV + PROIG + PROCV
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Integrated salary times period days net of absences, at a fixed rate of 0.05. It must run
    ''' after c_DAUS_DiasAusentismos.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DIAS_AU As Integer
            DIAS_AU = CONCEPTOS.Item("DAUS").Total
            ' For example, a salary of 400 over 15 days with 1 absence gives 400 * 14 * 0.05 =
            ' 280.
            CONCEPTOS.Item("PINFP").Total = ((TRABAJADOR.SueldoIntegrado) * (PERIODO.Dias - (DIAS_AU))) * (0.05)
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Accrues the year-end bonus in proportion to the days paid this period, using the bonus days
    ''' that dbTIPOSINTEGRACION gives for the worker type and seniority.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Antiguedad As Integer
            Dim DiasVacaciones As Integer
            Dim Factor As Double
            Dim PROAG As Double
            Dim rFROMULUTILIDAD() As DataRow

            ' Completed years at the period end, plus 1.
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(TRABAJADOR.FechaIngreso, PERIODO.FechaFinal) + 1

            ' Matches the worker type and seniority as text; with no matching row, PROAG stays 0
            ' and 0 is written.
            rFROMULUTILIDAD = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & TRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If rFROMULUTILIDAD.Length > 0 Then
                DiasVacaciones = rFROMULUTILIDAD(0).Item("dias_aguinaldo")
                ' Spreads the yearly bonus days over 365 days. For example, 15 bonus days, 30 paid
                ' days and a daily salary of 200 give 15 / 365 * 30 * 200 ≈ 246.58.
                Factor = DiasVacaciones / 365
                PROAG = Factor * (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total) * TRABAJADOR.SueldoDiario
            End If
            CONCEPTOS.Item("PROAG").Total = PROAG
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, writing to AGUI instead of PROAG,
    ''' and likewise 0 when no row matches.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Antiguedad As Integer
            Dim DiasVacaciones As Integer
            Dim Factor As Double
            Dim AGUI As Double
            Dim rFROMULUTILIDAD() As DataRow

            Antiguedad = MOD_FUNCIONES.AniosCumplidos(TRABAJADOR.FechaIngreso, PERIODO.FechaFinal) + 1
            rFROMULUTILIDAD = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & TRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If rFROMULUTILIDAD.Length > 0 Then
                DiasVacaciones = rFROMULUTILIDAD(0).Item("dias_aguinaldo")
                Factor = DiasVacaciones / 365
                AGUI = Factor * (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total) * TRABAJADOR.SueldoDiario
            End If

            CONCEPTOS.Item("AGUI").Total = AGUI
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same seniority lookup and proportional formula as c_PROAG_PROVISION_AGUINALDO_, but it reads
    ''' dias_vacaciones. For example, 12 days over 30 paid days at 200 per day give 12 / 365 * 30 *
    ''' 200 ≈ 197.26, and it writes 0 when no row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Antiguedad As Integer
            Dim DiasVacaciones As Integer
            Dim Factor As Double
            Dim PVAC As Double
            Dim rFROMULUTILIDAD() As DataRow

            Antiguedad = MOD_FUNCIONES.AniosCumplidos(TRABAJADOR.FechaIngreso, PERIODO.FechaFinal) + 1
            rFROMULUTILIDAD = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & TRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If rFROMULUTILIDAD.Length > 0 Then
                DiasVacaciones = rFROMULUTILIDAD(0).Item("dias_vacaciones")
                Factor = DiasVacaciones / 365
                PVAC = Factor * (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total) * TRABAJADOR.SueldoDiario

            End If
            CONCEPTOS.Item("PVAC").Total = PVAC
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function


End Class
