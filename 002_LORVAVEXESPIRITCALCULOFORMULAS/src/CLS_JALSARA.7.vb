' Payroll formula routines that each fill one or more entries of a concept collection for one
' worker and period. They write into Total, and sometimes Cap1, Exento or Gravado, instead of
' returning a value. Absence counters count rows in shared global tables within a date window, and
' day counters read worker fields unless the concept was captured by hand. Provisions then combine
' those day totals with salary, rate tables and seniority lookups. DVAC and DPXP must be filled
' before DVIG, DVIG before DAUS and DINCAP adjust it, and all of these before the provisions,
' because each reads the others' Totals.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts unjustified absence days for the worker by counting rows of type F in the global
    ''' absence table within the period window. The result goes into both Cap1 and Total of concept
    ''' DIASF.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim DiasFaltaInjustificada As Integer = 0
                ' A captured concept keeps its manual value: Total is copied from Cap1 and no
                ' counting is done.
                If oCONCEPTOS.Item("DIASF").Capturado Then
                    oCONCEPTOS.Item("DIASF").Total = oCONCEPTOS.Item("DIASF").Cap1
                    Exit Function
                End If

                Dim FechaTemp1 As DateTime
                Dim FechaTemp2 As DateTime
                ' The global setting picks the window. "A" uses the period's absence cut-off
                ' dates; any other value uses the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaTemp1 = oPERIODO.FechaCorteInicial
                    FechaTemp2 = oPERIODO.FechaCorteFinal
                Else
                    FechaTemp1 = oPERIODO.FechaInicial
                    FechaTemp2 = oPERIODO.FechaFinal
                End If

                ' If the worker's last movement falls inside the window, the window starts there
                ' instead. For example, with a window of the 1st to the 15th and a last movement
                ' on the 10th, only the 10th to the 15th are counted.
                If .FechaUltimoMov >= FechaTemp1 And .FechaUltimoMov <= FechaTemp2 Then
                    FechaTemp1 = .FechaUltimoMov
                End If

                ' The filter matches the worker's trimmed key, an inclusive date range on fha194,
                ' and the absence type. Each function changes only the type letter and the table
                ' it reads.
                Dim Where As String = "(cve146='" & .Clave.Trim & "') and " &
                    "(fha194>='" & Format(FechaTemp1, "dd/MM/yyyy") & "' and " &
                    "fha194<='" & Format(FechaTemp2, "dd/MM/yyyy") & "') and " &
                    "(tipo ='F')"
                Dim rows() As DataRow = gdtFALTAS.Select(Where)
                With oCONCEPTOS
                    ' Each matching row counts as one day, whatever else the row holds.
                    DiasFaltaInjustificada = rows.Length

                    ' Workers whose payroll type is "1" are capped at 6. For example, 8 matching
                    ' rows become 6, while 5 rows stay 5.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltaInjustificada > 6 Then
                        DiasFaltaInjustificada = 6
                    End If

                    ' Cap1 is overwritten together with Total, so after this call the concept
                    ' holds the computed count and no longer any earlier Cap1 value.
                    oCONCEPTOS.Item("DIASF").Cap1 = DiasFaltaInjustificada
                    oCONCEPTOS.Item("DIASF").Total = DiasFaltaInjustificada
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts paternity leave days as rows of type PP in the worker-absence table, using the same
    ''' capture override and date window as DIASF but with no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim DiasFaltaInjustificada As Integer = 0
                If oCONCEPTOS.Item("DPXP").Capturado Then
                    oCONCEPTOS.Item("DPXP").Total = oCONCEPTOS.Item("DPXP").Cap1
                    Exit Function
                End If

                Dim FechaTemp1 As DateTime
                Dim FechaTemp2 As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaTemp1 = oPERIODO.FechaCorteInicial
                    FechaTemp2 = oPERIODO.FechaCorteFinal
                Else
                    FechaTemp1 = oPERIODO.FechaInicial
                    FechaTemp2 = oPERIODO.FechaFinal
                End If

                If .FechaUltimoMov >= FechaTemp1 And .FechaUltimoMov <= FechaTemp2 Then
                    FechaTemp1 = .FechaUltimoMov
                End If

                Dim Where As String = "(cve146='" & .Clave.Trim & "') and " &
                    "(fha194>='" & Format(FechaTemp1, "dd/MM/yyyy") & "' and " &
                    "fha194<='" & Format(FechaTemp2, "dd/MM/yyyy") & "') and " &
                    "(tipo ='PP')"
                Dim rows() As DataRow = gdtAUSENTISMOSc.Select(Where)
                With oCONCEPTOS
                    DiasFaltaInjustificada = rows.Length
                    oCONCEPTOS.Item("DPXP").Cap1 = DiasFaltaInjustificada
                    oCONCEPTOS.Item("DPXP").Total = DiasFaltaInjustificada
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts late arrivals as rows of type R in the worker-absence table over the same window. It
    ''' stores the count in Cap1 and Total of RETA.
    ''' </summary>
    Public Overridable Function c_RETA_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim Retardos As Integer = 0
                If oCONCEPTOS.Item("RETA").Capturado Then
                    oCONCEPTOS.Item("RETA").Total = oCONCEPTOS.Item("RETA").Cap1
                    Exit Function
                End If

                Dim FechaTemp1 As DateTime
                Dim FechaTemp2 As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaTemp1 = oPERIODO.FechaCorteInicial
                    FechaTemp2 = oPERIODO.FechaCorteFinal
                Else
                    FechaTemp1 = oPERIODO.FechaInicial
                    FechaTemp2 = oPERIODO.FechaFinal
                End If

                If .FechaUltimoMov >= FechaTemp1 And .FechaUltimoMov <= FechaTemp2 Then
                    FechaTemp1 = .FechaUltimoMov
                End If

                Dim Where As String = "(cve146='" & .Clave.Trim & "') and " &
                    "(fha194>='" & Format(FechaTemp1, "dd/MM/yyyy") & "' and " &
                    "fha194<='" & Format(FechaTemp2, "dd/MM/yyyy") & "') and " &
                    "(tipo ='R')"
                Dim rows() As DataRow = gdtAUSENTISMOSc.Select(Where)
                With oCONCEPTOS
                    Retardos = rows.Length
                    oCONCEPTOS.Item("RETA").Cap1 = Retardos
                    oCONCEPTOS.Item("RETA").Total = Retardos
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_RETA_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits concept 49 into an exempt and a taxable part. The exempt part is limited to the
    ''' minimum wage times the paid days.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Paid days are the sum of the DVIG, DVAC and DPEND totals, so those concepts must
            ' already be computed.
            Dim DIASTBJ As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total
            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            Dim Limite As Double = SalarioMinimo * DIASTBJ
            ' The limit drops its fractional part. For example, a minimum wage of 100.05 times 15
            ' days gives 1500.75, which becomes 1500.
            Limite = Decimal.Truncate(Limite)
            For Each CONCEPTO As Object In gPARAMS02.ConceptosPrevisionSocial
                ' Each concept listed in the global social-welfare list is added onto whatever
                ' Total concept 49 already holds.
                mCONCEPTOS.Item("49").Total += mCONCEPTOS.Item(CONCEPTO).Total
            Next
            ' The exempt amount is the smaller of the total and the limit. For example, a total of
            ' 1800 against a limit of 1500 gives 1500 exempt and 300 taxable.
            Dim Exento As Double = IIf(mCONCEPTOS.Item("49").Total <= Limite,
                                       mCONCEPTOS.Item("49").Total, Limite)
            mCONCEPTOS.Item("EX49").Total = Exento
            ' The exempt part is added to the EXEN aggregate and the taxable remainder to PGR1.
            ' Repeated calls for the same worker therefore add to both again.
            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("EX49").Total)

            mCONCEPTOS.Item("49").Exento = Exento
            mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DVAC from the worker's vacation days. This routine must run before DVIG, which
    ''' subtracts DVAC.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Veces As Integer = 0
        Try
            With mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' When DVAC is captured, a zero Cap1 leaves the existing Total untouched. In
                ' either case the routine stops here.
                If oCONCEPTOS.Item("DVAC").Capturado Then
                    If oCONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                        oCONCEPTOS.Item("DVAC").Total = oCONCEPTOS.Item("DVAC").Cap1
                    End If
                    Exit Function
                End If
                Dim DiasVac As Integer = .DiasVacaciones
                ' Zero or negative vacation days leave DVAC's Total as it was.
                If DiasVac > 0 Then oCONCEPTOS.Item("DVAC").Total = DiasVac
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes worked days (DVIG) from the worker's worked days, after subtracting the vacation
    ''' and paternity days already stored in DVAC and DPXP.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Veces As Integer = 0
        With mTRABAJADOR
            Try
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' A nonzero Cap1 counts as a manual value even when the Capturado flag is off.
                If oCONCEPTOS.Item("DVIG").Cap1 <> 0 Or oCONCEPTOS.Item("DVIG").Capturado Then
                    oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DVIG").Cap1
                Else
                    ' When concept 50 was captured, worked days are fixed at 15 regardless of the
                    ' worker's data.
                    If oCONCEPTOS.Item("50").Capturado Then
                        oCONCEPTOS.Item("DVIG").Total = 15
                    Else
                        ' Every branch below applies the same formula. For example, 15 worked days
                        ' minus 3 vacation days minus 2 paternity days gives 10.
                        If gPARAMS02.PagoConfianza Then
                            If (.TipoTrabajador.Trim = "CA" Or .TipoTrabajador.Trim = "CAA") And oPERIODO.IsMesFin Then
                                If oPERIODO.Dias >= 15 And .DiasTrabajados > 15 Then
                                    oCONCEPTOS.Item("DVIG").Total = .DiasTrabajados - oCONCEPTOS.Item("DVAC").Total - oCONCEPTOS.Item("DPXP").Total
                                Else
                                    oCONCEPTOS.Item("DVIG").Total = .DiasTrabajados - oCONCEPTOS.Item("DVAC").Total - oCONCEPTOS.Item("DPXP").Total
                                End If
                            Else
                                oCONCEPTOS.Item("DVIG").Total = .DiasTrabajados - oCONCEPTOS.Item("DVAC").Total - oCONCEPTOS.Item("DPXP").Total
                            End If
                        Else
                            oCONCEPTOS.Item("DVIG").Total = .DiasTrabajados - oCONCEPTOS.Item("DVAC").Total - oCONCEPTOS.Item("DPXP").Total
                        End If
                    End If
                End If

                ' Negative results are floored at zero. Later subtractions by DAUS and DINCAP
                ' happen after this floor.
                If oCONCEPTOS.Item("DVIG").Total < 0 Then oCONCEPTOS.Item("DVIG").Total = 0
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Fills DAUS, the absence days. When a manual value exists, it also removes those days from
    ''' DVIG, so this must run after DVIG is computed.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Si viene importado, tomar los dias del archivo.
        Try
            With mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If oCONCEPTOS.Item("DAUS").Cap1 <> 0 Or oCONCEPTOS.Item("DAUS").Capturado Then
                    ' A manual Cap1 is added to the worker's own absence days, but only Cap1 is
                    ' taken off DVIG. For example, Cap1 2 with 1 worker absence day gives DAUS 3,
                    ' and DVIG drops from 10 to 8.
                    oCONCEPTOS.Item("DAUS").Total = (oCONCEPTOS.Item("DAUS").Cap1 + .DiasAusentismo)
                    oCONCEPTOS.Item("DVIG").Total -= oCONCEPTOS.Item("DAUS").Cap1
                Else
                    oCONCEPTOS.Item("DAUS").Total = .DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's rest days into DDESC with no capture override.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            oCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DINCAP, the incapacity days. A manual value replaces the worker's figure outright and
    ''' is also subtracted from DVIG, so this runs after DVIG.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or oCONCEPTOS.Item("DINCAP").Capturado Then
                oCONCEPTOS.Item("DINCAP").Total = (oCONCEPTOS.Item("DINCAP").Cap1)
                oCONCEPTOS.Item("DVIG").Total -= oCONCEPTOS.Item("DINCAP").Cap1
            Else
                oCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Estimates the employer's social-security cost for the period from the latest dated rate row,
    ''' the worker's risk rate and the integrated salary. It sums eight components into PIMSP and
    ''' also stores two of them in PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CUOTA_FIJA As Double
            Dim EXEDENTE_DEL_25_PATRON As Double
            Dim PRESTACIONES_EN_DINERO_PATRÓN As Double
            Dim GMP_DEL_25_PATRON As Double
            Dim RCV_PATRON As Double
            Dim RIESGO_TRABAJO As Double
            Dim RETIRO As Double
            Dim FACTOR_INVALIDEZ As Double
            Dim INVALIDEZ_Y_VIDA As Double
            Dim GUARDERIAS_PRESTACIONES_SOCIALES As Double
            Dim ENFERMEDADES_Y_MATERNIDAD_PATRON As Double
            Dim ENFERMEDADES_Y_MATERNIDAD_OBRERO As Double

            'Obtiene salario minimo distrito federal
            Dim SALARIOMINIMODF As Double = gPARAMS02.SalarioMinimoDf
            'Salario minimo 25 veces mas.
            Dim SM25SMDF As Double = SALARIOMINIMODF * 25
            'salario minimo 3 veces
            Dim SM3SMDF As Double = SALARIOMINIMODF * 3

            'obtiene la tasa actual en base a la fecha.
            Dim ROW As DataRow

            ' Rows dated up to now are sorted newest first, and the first row supplies every rate.
            ' With no row, every rate stays 0 and those components come out as 0.
            Dim ROWS() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If ROWS.Length > 0 Then
                ROW = ROWS(0)
                CUOTA_FIJA = ROW("cfp")
                EXEDENTE_DEL_25_PATRON = ROW("cpp")
                PRESTACIONES_EN_DINERO_PATRÓN = ROW("pdp")
                GMP_DEL_25_PATRON = ROW("crpp")
                RCV_PATRON = ROW("ivp")
                GUARDERIAS_PRESTACIONES_SOCIALES = ROW("guard")
                FACTOR_INVALIDEZ = ROW("ivst")
                ' Only these three columns are checked for DBNull. A null in any other rate column
                ' raises an error that is caught below, so PIMSP is not written.
                RETIRO = IIf(Not IsDBNull(ROW("retiro")), ROW("retiro"), 0)
                ENFERMEDADES_Y_MATERNIDAD_PATRON = IIf(Not IsDBNull(ROW("cvp")), ROW("cvp"), 0)
                ENFERMEDADES_Y_MATERNIDAD_OBRERO = IIf(Not IsDBNull(ROW("APINF")), ROW("APINF"), 0)
            End If
            'obtiene los dias de ausentismo
            Dim DIAS_AUSENTISMO As Integer = oCONCEPTOS.Item("DAUS").Total
            Dim DIAS_INCAPACIDAD As Integer = oCONCEPTOS.Item("DINCAP").Total
            ' The work-risk rate comes from the worker's row in the employer-registration table,
            ' matched on the untrimmed key. When no row is found the rate is 0.
            ROWS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If ROWS.Length > 0 Then
                ROW = ROWS(0)
                RIESGO_TRABAJO = ROW("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO = 0
            End If

            ' Rates are stored as percentages, so each is divided by 100. For example, a minimum
            ' wage of 100, a period of 15 days, 1 incapacity day and a rate of 20 give 100 × 14 ×
            ' 0.20 = 280.
            CUOTA_FIJA = SALARIOMINIMODF * (mPERIODO.Dias - DIAS_INCAPACIDAD) * (CUOTA_FIJA / 100)
            ' Only salary above three minimum wages is charged here. For example, 400 against a
            ' threshold of 300 leaves 100 per day times the days times the rate.
            If mTRABAJADOR.SueldoIntegrado > SM3SMDF Then
                EXEDENTE_DEL_25_PATRON = (mTRABAJADOR.SueldoIntegrado - SM3SMDF) * (mPERIODO.Dias - DIAS_INCAPACIDAD) * (EXEDENTE_DEL_25_PATRON / 100)
            Else
                EXEDENTE_DEL_25_PATRON = 0
            End If
            PRESTACIONES_EN_DINERO_PATRÓN = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DIAS_INCAPACIDAD) * (PRESTACIONES_EN_DINERO_PATRÓN / 100)
            GMP_DEL_25_PATRON = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DIAS_INCAPACIDAD) * (GMP_DEL_25_PATRON / 100)

            ' From here on, the day basis also subtracts absence days. Using the example above
            ' with 1 absence day, the basis becomes 13 days.
            RIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DIAS_INCAPACIDAD + DIAS_AUSENTISMO)) * (RIESGO_TRABAJO / 100)

            ' At or above 25 minimum wages, the base becomes the minimum wage times the invalidez
            ' factor instead of the integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= SM25SMDF Then
                INVALIDEZ_Y_VIDA = SALARIOMINIMODF * FACTOR_INVALIDEZ * (mPERIODO.Dias - (DIAS_INCAPACIDAD + DIAS_AUSENTISMO)) * (RCV_PATRON / 100)
            Else
                INVALIDEZ_Y_VIDA = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DIAS_INCAPACIDAD + DIAS_AUSENTISMO)) * (RCV_PATRON / 100)
            End If

            GUARDERIAS_PRESTACIONES_SOCIALES = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DIAS_INCAPACIDAD + DIAS_AUSENTISMO)) * (GUARDERIAS_PRESTACIONES_SOCIALES / 100)
            If mTRABAJADOR.SueldoIntegrado >= SM25SMDF Then
                ENFERMEDADES_Y_MATERNIDAD_PATRON = SALARIOMINIMODF * FACTOR_INVALIDEZ * (mPERIODO.Dias - (DIAS_INCAPACIDAD + DIAS_AUSENTISMO)) * (ENFERMEDADES_Y_MATERNIDAD_PATRON / 100)
                ENFERMEDADES_Y_MATERNIDAD_OBRERO = SALARIOMINIMODF * FACTOR_INVALIDEZ * (oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DPEND").Total) * (ENFERMEDADES_Y_MATERNIDAD_OBRERO / 100)

            Else
                ENFERMEDADES_Y_MATERNIDAD_PATRON = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DIAS_INCAPACIDAD + DIAS_AUSENTISMO)) * (ENFERMEDADES_Y_MATERNIDAD_PATRON / 100)
                ENFERMEDADES_Y_MATERNIDAD_OBRERO = mTRABAJADOR.SueldoIntegrado * (oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DPEND").Total) * (ENFERMEDADES_Y_MATERNIDAD_OBRERO / 100)

            End If

            ' PROIV and PROCV receive the invalidez and employer illness components separately, in
            ' addition to their share of the PIMSP sum.
            oCONCEPTOS.Item("PROIV").Total = INVALIDEZ_Y_VIDA
            oCONCEPTOS.Item("PROCV").Total = ENFERMEDADES_Y_MATERNIDAD_PATRON

            oCONCEPTOS.Item("PIMSP").Total = CUOTA_FIJA + EXEDENTE_DEL_25_PATRON + PRESTACIONES_EN_DINERO_PATRÓN + GMP_DEL_25_PATRON + RIESGO_TRABAJO + INVALIDEZ_Y_VIDA + GUARDERIAS_PRESTACIONES_SOCIALES + ENFERMEDADES_Y_MATERNIDAD_PATRON

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The INFONAVIT provision is 5% of the integrated salary over the period days minus DAUS. For
    ''' example, 400 × (15 − 1) × 0.05 = 280. Incapacity days are not subtracted, and DAUS must
    ''' already be computed.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim DiasClave As Integer = oCONCEPTOS.Item("DAUS").Total
                oCONCEPTOS.Item("PINFP").Total = ((.SueldoIntegrado) * (mPERIODO.Dias - (DiasClave)) * 0.05)
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The year-end bonus provision is the table's bonus days divided by 365, times the paid days
    ''' (DVIG + DVAC + DPEND), times the daily salary.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Seniority counts completed anniversaries. A December hire with a period ending
            ' the next January still gets 1. The value is matched as text against the
            ' antiguedad column.
            Dim ANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim DIAS_AGUINALDO_ As Integer
            Dim PROVISION_DE_AGUINALDO As Double
            Dim rows() As DataRow
            ' The lookup uses the worker type as factor key and seniority as text. Only the first
            ' matching row is used.
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            ' With no matching row, the provision stays 0 and 0 is still written to PROAG.
            If (rows.Length > 0) Then
                DIAS_AGUINALDO_ = rows(0)("dias_aguinaldo")
                ' For example, 15 bonus days, 15 paid days and a daily salary of 300 give 15/365 ×
                ' 15 × 300 ≈ 184.93.
                PROVISION_DE_AGUINALDO = (DIAS_AGUINALDO_ / 365) * (oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS.Item("PROAG").Total = PROVISION_DE_AGUINALDO
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same lookup and formula as the PROAG routine but stores the result in AGUI. The
    ''' two concepts hold equal values when both run on the same data.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DIAS_AGUINALDO_ As Integer
            Dim PROVISION_DE_AGUINALDO As Double
            Dim rows() As DataRow
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If (rows.Length > 0) Then
                DIAS_AGUINALDO_ = rows(0)("dias_aguinaldo")
                PROVISION_DE_AGUINALDO = (DIAS_AGUINALDO_ / 365) * (oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS.Item("AGUI").Total = PROVISION_DE_AGUINALDO
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The vacation provision uses the table's vacation days with the same seniority lookup and
    ''' paid-day basis. For example, 12 days, 15 paid days and a daily salary of 300 give 12/365 ×
    ''' 15 × 300 ≈ 147.95.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DIAS_VACACIONES As Integer
            Dim PROVISION_DE_VACACIONES As Double
            Dim rows() As DataRow
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If (rows.Length > 0) Then
                DIAS_VACACIONES = rows(0)("dias_vacaciones")
                PROVISION_DE_VACACIONES = (DIAS_VACACIONES / 365) * (oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' PVAC is overwritten with 0 when no table row matches.
            oCONCEPTOS.Item("PVAC").Total = PROVISION_DE_VACACIONES
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

End Class
