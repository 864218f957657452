' Payroll formula routines that work by writing the Total (and sometimes Cap1) of named concepts
' in a CLS_COLLECTION_CONCEPTOS for one worker and period, rather than by returning a value. The
' day counts (vacation, worked, seventh day, absence, special leave, rest, incapacity) come from
' captured values, worker properties or the worker's absence table. The provision routines then
' combine those counts with rate tables in MOD_TABLAS and settings in gPARAMS02. Several routines
' read concepts that others here write, such as DVAC, DVIG, DAUS and DINCAP, so their results
' depend on the order in which the caller runs them. Every routine catches its own exceptions and
' shows them in a message box, and any totals already written stay in place.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Adds to concept 49 the totals of every perception concept (TipoConcepto "P") whose key is in
    ''' the comma-separated list gPARAMS02.ConceptosPrevisionSocial, then mirrors the sum into EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gcTRABAJADOR As CLS_TRABAJADORc
            Dim gcPERIODO As CLS_PERIODO
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gcCONCEPTO As CLS_CONCEPTO

            gcTRABAJADOR = mTRABAJADOR
            gcPERIODO = mPERIODO
            gcCONCEPTOS = mCONCEPTOS

            Dim Dias As Integer
            Dim vUMA As Double
            Dim Sueldo As Double
            Dim vClave As String

            Dias = gcCONCEPTOS.Item("DNOM").Total + gcCONCEPTOS.Item("DPEND").Total
            vUMA = GetSalarioMinimo_(gcTRABAJADOR, gcPERIODO)
            Sueldo = vUMA * Dias

            Sueldo = Math.Truncate(CDec(Sueldo))

            For Each gcCONCEPTO In mCONCEPTOS

                vClave = gcCONCEPTO.Clave.Trim & ","

                ' Spaces are removed from the list and a comma is put in front of it, and the key
                ' is searched as ",KEY,", so only whole entries match. For example, key "1" does
                ' not match a list "10,11", because ",1," is not in ",10,11".
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & vClave) And gcCONCEPTO.TipoConcepto.Trim = "P" Then
                    ' Accumulates onto the existing 49 total without resetting it first, so the
                    ' result includes whatever 49 held on entry.
                    gcCONCEPTOS.Item("49").Total += gcCONCEPTO.Total
                End If
            Next
            ' EX49 receives the same amount as 49 after the loop.
            gcCONCEPTOS.Item("EX49").Total = gcCONCEPTOS.Item("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets vacation days DVAC. A captured DVAC takes its Cap1, and an uncaptured one takes the
    ''' worker's DiasVacaciones. A zero Cap1 or a non-positive DiasVacaciones leaves the previous
    ''' DVAC total untouched instead of zeroing it.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gcTRABAJADOR As CLS_TRABAJADORc
            Dim gcPERIODO As CLS_PERIODO
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Dias As Integer = Nothing

            gcTRABAJADOR = mTRABAJADOR
            gcPERIODO = mPERIODO
            gcCONCEPTOS = mCONCEPTOS

            With gcCONCEPTOS
                If .Item("DVAC").Capturado Then
                    ' Captured with Cap1 = 0 falls through with no write, unlike DAUS and DINCAP,
                    ' where a captured zero is written.
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    Dias = gcTRABAJADOR.DiasVacaciones
                    If Dias > 0 Then
                        .Item("DVAC").Total = Dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes worked days DVIG. A captured DVIG is taken from Cap1 as is. Otherwise it is the
    ''' worker's DiasTrabajados minus the leave-type days DVAC + DIASC + DPXP, so DVAC must already
    ''' hold this period's value when this runs.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIASVAC As Double = 0.0
        Dim DIASAUS As Double = 0.0
        Dim gcTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            Dim gcPERIODO As CLS_PERIODO
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            gcTRABAJADOR = mTRABAJADOR
            gcPERIODO = mPERIODO
            gcCONCEPTOS = mCONCEPTOS

            With gcCONCEPTOS
                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    DIASVAC = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                    ' DIASAUS only decides the 15-day override below and is not subtracted from
                    ' DVIG.
                    DIASAUS = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    .Item("DVIG").Total = gcTRABAJADOR.DiasTrabajados - DIASVAC
                    ' With PagoVigencia "NO", a period whose category starts with "Q" and has at
                    ' least 15 absence days is forced to 15. Example: DiasTrabajados 15, DVAC 3
                    ' gives 12, and then 16 absence days raise it to 15.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If Mid(gcPERIODO.Categoria, 1, 1) = "Q" And DIASAUS >= 15 Then
                            .Item("DVIG").Total = 15
                        End If
                    End If
                    ' The floor at zero is applied last. Example: DiasTrabajados 5 with 8 leave
                    ' days gives -3, which becomes 0.
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & gcTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Seventh-day concept SEPD: Cap1 gets DNOM/6 and Total gets DVIG/6. Example: DVIG 12 gives a
    ''' Total of 2. Both are zeroed for 7-day periods. The routine also rewrites the absence total
    ''' DAUS.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Total
        Dim DIAS As Integer = 0
        Dim gcTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            Dim gcPERIODO As CLS_PERIODO
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            gcTRABAJADOR = mTRABAJADOR
            gcPERIODO = mPERIODO
            gcCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                Total = gcCONCEPTOS.Item("DNOM").Total / 6
            Else
                Total = gcCONCEPTOS.Item("DVIG").Total / 6
            End If
            gcCONCEPTOS.Item("SEPD").Cap1 = gcCONCEPTOS.Item("DNOM").Total / 6
            gcCONCEPTOS.Item("SEPD").Total = gcCONCEPTOS.Item("DVIG").Total / 6

            ' A period of exactly 7 days gets no seventh-day amount in either field.
            If gcPERIODO.Dias = 7 Then
                gcCONCEPTOS.Item("SEPD").Cap1 = 0
                gcCONCEPTOS.Item("SEPD").Total = 0
            End If

            ' DAUS becomes the sum of the eight absence concepts, including DINCAP, when
            ' PagoVigencia is "NO", and a fixed 7 otherwise. c_DAUS_DiasAusentismos also writes
            ' DAUS, so whichever of the two runs last decides the value.
            If gPARAMS02.PagoVigencia = "NO" Then
                gcCONCEPTOS.Item("DAUS").Total = gcCONCEPTOS.Item("DIASF").Total + gcCONCEPTOS.Item("DINCAP").Total + gcCONCEPTOS.Item("DIASM").Total + gcCONCEPTOS.Item("DIAST").Total + gcCONCEPTOS.Item("DIASO").Total + gcCONCEPTOS.Item("DIASP").Total + gcCONCEPTOS.Item("DIASR").Total + gcCONCEPTOS.Item("DIASS").Total
            Else
                gcCONCEPTOS.Item("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & gcTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets absence days DAUS. A nonzero Cap1 or a set Capturado flag makes Cap1 the total, so a
    ''' captured zero really gives 0. Otherwise the worker's DiasAusentismo is used.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gcTRABAJADOR As CLS_TRABAJADORc
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            gcTRABAJADOR = mTRABAJADOR
            gcCONCEPTOS = mCONCEPTOS

            If gcCONCEPTOS.Item("DAUS").Cap1 <> 0 Or gcCONCEPTOS.Item("DAUS").Capturado Then
                gcCONCEPTOS.Item("DAUS").Total = gcCONCEPTOS.Item("DAUS").Cap1
            Else
                gcCONCEPTOS.Item("DAUS").Total = gcTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts special-leave days DPE as the number of absence rows of type 'PE' whose
    ''' fecha_ausentismo falls within the period, both ends included.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gcTRABAJADOR As CLS_TRABAJADORc
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gcPERIODO As CLS_PERIODO

            Dim dc As Data.DataTable
            Dim drc() As Data.DataRow
            Dim Filtro As String
            Dim DIAS As Integer


            gcTRABAJADOR = mTRABAJADOR
            gcCONCEPTOS = mCONCEPTOS
            gcPERIODO = mPERIODO

            dc = gcTRABAJADOR.GetAusentismos
            ' When the worker has no absence table, DIAS keeps its default 0, so DPE is still
            ' written as 0.
            If Not dc Is Nothing Then
                ' Dates go between # marks in MM/dd/yyyy form, the literal format DataTable filter
                ' expressions use. Each matching row counts as one day, so two rows on the same
                ' date count twice.
                Filtro = "(fecha_ausentismo>=#" & Format(gcPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(gcPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                drc = dc.Select(Filtro)
                DIAS = drc.Length
            End If
            gcCONCEPTOS.Item("DPE").Total = DIAS
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC, with no captured override.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            gcCONCEPTOS = mCONCEPTOS
            gcCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets incapacity days DINCAP with the same rule as DAUS: a nonzero Cap1 or the Capturado flag
    ''' means Cap1 is used, and otherwise the worker's DiasIncapacidad.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            gcCONCEPTOS = mCONCEPTOS

            If gcCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or gcCONCEPTOS.Item("DINCAP").Capturado Then
                gcCONCEPTOS.Item("DINCAP").Total = gcCONCEPTOS.Item("DINCAP").Cap1
            Else
                gcCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employer IMSS provision. It takes the most recent rate row, caps the salary at multiples of
    ''' the base in gPARAMS02.SalarioMinimoDf, and builds eight contribution parts from the period
    ''' days less incapacity (and, for some parts, absence) days. It writes the sum to PIMSP, and
    ''' the ivp and cvp parts also to PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gcPERIODO As CLS_PERIODO
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gcTRABAJADOR As CLS_TRABAJADORc

            Dim P_CFP, P_CPP, P_PDP, P_CRPP, P_IVP, P_GUARD, P_IVST, P_SUELDO_UMA As Double
            Dim P_SALARIO_UMAxSM, P_RETIRO, P_CVP, P_APINF, P_SALARIO_IMSSxSM As Double
            Dim cfp, pdp, crpp, ivp, RiesgoTrabajo As Double
            Dim guard, cvp, EXTRAS, APINF As Double

            Dim TOTAL_DIAS_AUSENTISMOS, TOTAL_DIAS_INCAPACIDADES As Integer
            Dim DIAS_IMSS As Integer
            Dim Filtro As String
            Dim Row As DataRow

            gcPERIODO = mPERIODO
            gcCONCEPTOS = mCONCEPTOS
            gcTRABAJADOR = mTRABAJADOR
            P_SUELDO_UMA = gPARAMS02.SalarioMinimoDf

            ' Thresholds of 25x and 3x the base. Example: a base of 100 gives 2500 and 300.
            P_SALARIO_UMAxSM = P_SUELDO_UMA * 25
            P_SALARIO_IMSSxSM = P_SUELDO_UMA * 3

            Dim DiasMes As Integer
            DiasMes = Date.DaysInMonth(Year(gcPERIODO.FechaInicial), Month(gcPERIODO.FechaInicial))
            ' DIAS_IMSS stays 0 here, so every (Dias + DIAS_IMSS) term below equals the period's
            ' days.
            DIAS_IMSS = 0

            Dim DR() As DataRow
            Dim RIESGO As Double

            ' ********************************** SE DEFINEN PORCENTAJES PATRONALES ********************************************************

            DR = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
            ' The rows are sorted by FECHA descending, so DR(0) holds the latest rates in effect
            ' now. With no row, every percentage stays 0 and only RIESGO can be nonzero.
            If DR.Length > 0 Then
                Row = DR(0)
                P_CFP = Row.Item("cfp")
                P_CPP = Row.Item("cpp")
                P_PDP = Row.Item("pdp")
                P_CRPP = Row.Item("crpp")
                P_IVP = Row.Item("ivp")
                P_GUARD = Row.Item("guard")
                P_IVST = Row.Item("ivst")
                ' These three columns may be DBNull and fall back to 0. The seven above are read
                ' without that check.
                P_RETIRO = IIf(Not IsDBNull(Row.Item("retiro")), Row.Item("retiro"), 0)
                P_CVP = IIf(Not IsDBNull(Row.Item("cvp")), Row.Item("cvp"), 0)
                P_APINF = IIf(Not IsDBNull(Row.Item("APINF")), Row.Item("APINF"), 0)
            End If

            ' Absences exclude incapacity, so that where DAUS already contains DINCAP, formulas
            ' that subtract both counts remove incapacity days only once. CInt rounds any
            ' fractional day count.
            TOTAL_DIAS_AUSENTISMOS = CInt(gcCONCEPTOS.Item("DAUS").Total - gcCONCEPTOS.Item("DINCAP").Total)
            TOTAL_DIAS_INCAPACIDADES = CInt(gcCONCEPTOS.Item("DINCAP").Total)

            ' Single quotes in the worker key are doubled so the filter literal stays well formed.
            Filtro = "CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'"
            DR = MOD_TABLAS.gdtREgPATRONALES.Select(Filtro)

            ' Only the first matching employer-register row gives the work-risk percentage. With
            ' no match, RIESGO is 0.
            If DR.Length > 0 Then
                Row = DR(0)
                RiesgoTrabajo = Row.Item("RIESGO_TRABAJO")
            Else
                RiesgoTrabajo = 0
            End If

            ' ******************************* CALCULO DE CUOTAS CONTRIBUCIONES PATRONALES ******************************

            cfp = (P_SUELDO_UMA * ((gcPERIODO.Dias + DIAS_IMSS) - TOTAL_DIAS_INCAPACIDADES)) * (P_CFP / 100)

            ' Only the part of SueldoIntegrado above 3x the base is charged. Example: salary 400,
            ' base 100, 15 days, no incapacity and CPP 1.1 give 100 * 15 * 0.011 = 16.5.
            If gcTRABAJADOR.SueldoIntegrado > P_SALARIO_IMSSxSM Then
                EXTRAS = (gcTRABAJADOR.SueldoIntegrado - P_SALARIO_IMSSxSM) * ((gcPERIODO.Dias + DIAS_IMSS) - TOTAL_DIAS_INCAPACIDADES) * (P_CPP / 100)
            Else
                EXTRAS = 0
            End If

            ' pdp and crpp subtract only incapacity days, while RIESGO, ivp, guard and cvp
            ' subtract both incapacity and absence days.
            pdp = (gcTRABAJADOR.SueldoIntegrado * ((gcPERIODO.Dias + DIAS_IMSS) - TOTAL_DIAS_INCAPACIDADES)) * (P_PDP / 100)
            crpp = (gcTRABAJADOR.SueldoIntegrado * ((gcPERIODO.Dias + DIAS_IMSS) - TOTAL_DIAS_INCAPACIDADES)) * (P_CRPP / 100)
            RIESGO = (gcTRABAJADOR.SueldoIntegrado * ((gcPERIODO.Dias + DIAS_IMSS) - (TOTAL_DIAS_INCAPACIDADES + TOTAL_DIAS_AUSENTISMOS))) * (RiesgoTrabajo / 100)
            ' At or above 25x the base, ivp and cvp use base * P_IVST as the salary instead of
            ' SueldoIntegrado.
            If gcTRABAJADOR.SueldoIntegrado >= P_SALARIO_UMAxSM Then
                ivp = (P_SUELDO_UMA * P_IVST * (gcPERIODO.Dias - (TOTAL_DIAS_INCAPACIDADES + TOTAL_DIAS_AUSENTISMOS))) * (P_IVP / 100)
            Else
                ivp = (gcTRABAJADOR.SueldoIntegrado * ((gcPERIODO.Dias + DIAS_IMSS) - (TOTAL_DIAS_INCAPACIDADES + TOTAL_DIAS_AUSENTISMOS))) * (P_IVP / 100)
            End If
            guard = (gcTRABAJADOR.SueldoIntegrado * ((gcPERIODO.Dias + DIAS_IMSS) - (TOTAL_DIAS_INCAPACIDADES + TOTAL_DIAS_AUSENTISMOS))) * (P_GUARD / 100)

            If gcTRABAJADOR.SueldoIntegrado >= P_SALARIO_UMAxSM Then
                cvp = (P_SUELDO_UMA * P_IVST * ((gcPERIODO.Dias + DIAS_IMSS) - (TOTAL_DIAS_INCAPACIDADES + TOTAL_DIAS_AUSENTISMOS))) * (P_CVP / 100)
                APINF = (P_SUELDO_UMA * P_IVST * (gcCONCEPTOS.Item("DNOM").Total + gcCONCEPTOS.Item("DPEND").Total + DIAS_IMSS)) * (P_APINF / 100)
            Else
                cvp = (gcTRABAJADOR.SueldoIntegrado * ((gcPERIODO.Dias + DIAS_IMSS) - (TOTAL_DIAS_INCAPACIDADES + TOTAL_DIAS_AUSENTISMOS))) * (P_CVP / 100)
                APINF = (gcTRABAJADOR.SueldoIntegrado * (gcCONCEPTOS.Item("DNOM").Total + gcCONCEPTOS.Item("DPEND").Total + DIAS_IMSS)) * (P_APINF / 100)
            End If

            gcCONCEPTOS.Item("PROIV").Total = ivp
            gcCONCEPTOS.Item("PROCV").Total = cvp
            ' PIMSP is the sum of cfp, EXTRAS, pdp, crpp, RIESGO, ivp, guard and cvp.
            gcCONCEPTOS.Item("PIMSP").Total = cfp + EXTRAS + pdp + crpp + RIESGO + ivp + guard + cvp
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT provision PINFP: 5% of SueldoIntegrado times (period days + one possible extra day
    ''' - DAUS). Example: 300 * (15 + 1 - 2) * 0.05 = 210.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gcTRABAJADOR As CLS_TRABAJADORc
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gcPERIODO As CLS_PERIODO

            gcTRABAJADOR = mTRABAJADOR
            gcCONCEPTOS = mCONCEPTOS
            gcPERIODO = mPERIODO

            Dim DiasMes As Integer
            Dim DIAS_MES_VIG As Integer
            DiasMes = Date.DaysInMonth(Year(gcPERIODO.FechaInicial), Month(gcPERIODO.FechaInicial))
            DIAS_MES_VIG = 0

            ' The extra day applies only when all of these hold: the month of FechaInicial has 31
            ' days, the category starts with "Q", the period closes the month, the worker type
            ' starts with "C" and PagoConfianza is on.
            If DiasMes = 31 And Mid(gcPERIODO.Categoria, 1, 1) = "Q" _
             And gcPERIODO.IsMesFin And Mid(gcTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
             And gPARAMS02.PagoConfianza = True Then
                DIAS_MES_VIG = 1
            End If

            ' DAUS is read as written by whichever routine set it last, and CInt rounds it to
            ' whole days.
            Dim TOTAL_DIAS_AUSENTISMOS As Integer : TOTAL_DIAS_AUSENTISMOS = CInt(gcCONCEPTOS.Item("DAUS").Total)

            gcCONCEPTOS.Item("PINFP").Total = ((gcTRABAJADOR.SueldoIntegrado * ((gcPERIODO.Dias + DIAS_MES_VIG) - TOTAL_DIAS_AUSENTISMOS)) * 0.05)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Christmas-bonus provision PROAG: the dias_aguinaldo of the seniority row, divided by 365,
    ''' times the paid days DNOM + DPEND, times SueldoDiario.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            gcCONCEPTOS = mCONCEPTOS

            ' Completed years at the period end, plus one. Hired in December with the period
            ' ending the next January gives 0 + 1 = 1.
            Dim ANT As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DIAS_AGUI As Integer
            Dim PROAG As Double
            Dim Tabla As Data.DataTable
            Dim FilterString As String
            Dim rows() As Data.DataRow

            Tabla = MOD_TABLAS.dbTIPOSINTEGRACION
            ' The row is chosen by worker type and by seniority, which is compared as text. Quotes
            ' in the type are doubled for the filter.
            FilterString = "CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & ANT & "'"
            rows = Tabla.Select(FilterString)

            ' With no matching row, PROAG keeps its default 0 and the concept is written as 0.
            If rows.Length > 0 Then
                DIAS_AGUI = rows(0).Item("dias_aguinaldo")
                ' Example: 15 bonus days, 15 paid days and SueldoDiario 365 give 15 / 365 * 15 *
                ' 365 = 225.
                PROAG = (DIAS_AGUI / 365 * (gcCONCEPTOS.Item("DNOM").Total + gcCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario)
            End If
            gcCONCEPTOS.Item("PROAG").Total = PROAG
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the same bonus provision as c_PROAG_PROVISION_AGUINALDO_ but adds the possible
    ''' 31st-day extra day to the paid days, and writes the result to AGUI.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gcTRABAJADOR As CLS_TRABAJADORc
            Dim gcPERIODO As CLS_PERIODO

            gcCONCEPTOS = mCONCEPTOS
            gcTRABAJADOR = mTRABAJADOR
            gcPERIODO = mPERIODO

            Dim ANT, DIAS_VIG_CONF As Integer
            Dim DIAS_AGUI As Integer
            Dim PROAG As Double
            Dim Tabla As Data.DataTable
            Dim FilterString As String
            Dim rows() As Data.DataRow
            Dim DiasMes As Integer

            DiasMes = Date.DaysInMonth(Year(gcPERIODO.FechaInicial), Month(gcPERIODO.FechaInicial))
            DIAS_VIG_CONF = 0

            ' Uses the same five conditions as in the INFONAVIT provision for the one extra paid
            ' day.
            If DiasMes = 31 And Mid(gcPERIODO.Categoria, 1, 1) = "Q" _
             And gcPERIODO.IsMesFin And Mid(gcTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
             And gPARAMS02.PagoConfianza = True Then
                DIAS_VIG_CONF = 1
            End If


            ' Seniority is completed years at the period end plus one, the same key the other
            ' provisions use.
            ANT = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Tabla = MOD_TABLAS.dbTIPOSINTEGRACION
            FilterString = "CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & ANT & "'"
            rows = Tabla.Select(FilterString)

            If rows.Length > 0 Then
                DIAS_AGUI = rows(0).Item("dias_aguinaldo")
                ' Example: with the extra day, 15 bonus days, 15 + 1 paid days and SueldoDiario
                ' 365 give 240 instead of 225.
                PROAG = DIAS_AGUI / 365 * (gcCONCEPTOS.Item("DNOM").Total + gcCONCEPTOS.Item("DPEND").Total + DIAS_VIG_CONF) * mTRABAJADOR.SueldoDiario
            End If
            ' With no matching row, AGUI is written as 0.
            gcCONCEPTOS.Item("AGUI").Total = PROAG

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision PVAC: the dias_vacaciones of the seniority row, divided by 365, times the
    ''' paid days plus the possible extra day, times SueldoDiario.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gcTRABAJADOR As CLS_TRABAJADORc
            Dim gcPERIODO As CLS_PERIODO

            gcCONCEPTOS = mCONCEPTOS
            gcTRABAJADOR = mTRABAJADOR
            gcPERIODO = mPERIODO

            Dim ANT, DIAS_VIG_CONF As Integer
            Dim DIAS_VAC As Integer
            Dim PVAC As Double
            Dim Tabla As Data.DataTable
            Dim FilterString As String
            Dim rows() As Data.DataRow
            Dim DiasMes As Integer

            DiasMes = Date.DaysInMonth(Year(gcPERIODO.FechaInicial), Month(gcPERIODO.FechaInicial))
            DIAS_VIG_CONF = 0

            ' Uses the same extra-day rule as the bonus provision above.
            If DiasMes = 31 And Mid(gcPERIODO.Categoria, 1, 1) = "Q" _
             And gcPERIODO.IsMesFin And Mid(gcTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
             And gPARAMS02.PagoConfianza = True Then
                DIAS_VIG_CONF = 1
            End If

            ANT = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Tabla = MOD_TABLAS.dbTIPOSINTEGRACION
            FilterString = "CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & ANT & "'"
            rows = Tabla.Select(FilterString)

            ' With no matching row, PVAC stays 0.
            If rows.Length > 0 Then
                DIAS_VAC = rows(0).Item("dias_vacaciones")
                ' Example: 12 vacation days, 15 paid days, no extra day and SueldoDiario 365 give
                ' 180.
                PVAC = DIAS_VAC / 365 * (gcCONCEPTOS.Item("DNOM").Total + gcCONCEPTOS.Item("DPEND").Total + DIAS_VIG_CONF) * mTRABAJADOR.SueldoDiario
            End If
            gcCONCEPTOS.Item("PVAC").Total = PVAC

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation-premium provision PROPV: the vacation provision without the extra day, times
    ''' porcentaje_prima percent.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gcCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            gcCONCEPTOS = mCONCEPTOS

            Dim ANT As Integer
            Dim DIAS_VAC As Integer
            Dim PCT_PRIMA As Double
            Dim PROPV As Double
            Dim Tabla As Data.DataTable
            Dim FilterString As String
            Dim rows() As Data.DataRow

            ' Seniority is completed years plus one, as in the other provisions, so a worker in
            ' the first year uses the row with antiguedad 1.
            ANT = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Tabla = MOD_TABLAS.dbTIPOSINTEGRACION
            FilterString = "CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & ANT & "'"
            rows = Tabla.Select(FilterString)

            ' Both dias_vacaciones and porcentaje_prima come from the same seniority row, and with
            ' no row PROPV is written as 0.
            If rows.Length > 0 Then
                DIAS_VAC = rows(0).Item("dias_vacaciones")
                PCT_PRIMA = rows(0).Item("porcentaje_prima")
                ' Example: 12 vacation days, 15 paid days, SueldoDiario 365 and a 25% premium give
                ' 180 * 0.25 = 45.
                PROPV = (DIAS_VAC / 365 * (gcCONCEPTOS.Item("DNOM").Total + gcCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (PCT_PRIMA / 100)
            End If
            gcCONCEPTOS.Item("PROPV").Total = PROPV
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

End Class
