' Payroll concept calculators for one worker and one period. Each method reads some of the
' worker's fields, the period's dates and day count, and the concept collection keyed by code, and
' writes its result into one or more concept Totals. Later methods read Totals written by earlier
' ones: DVIG needs DVAC, DPXP and DINCAP; the IMSS and INFONAVIT provisions need DAUS and DINCAP;
' the year-based provisions need DVIG, DVAC and DPEND; PERC and DEDU add up whatever is in the
' collection at the time they run. No method assigns a return value, and any exception is shown in
' a message box instead of being raised.
Imports System.Windows.Forms

Partial Public Class CLS_REEF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's PP absence rows in the global absence table and stores the count in both
    ''' Cap1 and Total. Storing it in Cap1 does not set Capturado, so the next call counts again
    ''' instead of keeping the value.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Se usa para calcular el PERMISO DE PATERIDAD de un Trabajador
        Try

            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _FechaInicio As Date
            Dim _FechaFin As Date
            Dim total As Integer = 0

            'Si el concepto esta capturado no calculamos , lo dejamos al usuario
            If _CONCEPTOS("DPXP").Capturado Then
                _CONCEPTOS("DPXP").Total = _CONCEPTOS("DPXP").Cap1
            Else

                ' A parameter value of "A" uses the period's cut dates. Any other value uses the
                ' period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    _FechaInicio = _PERIODO.FechaCorteInicial
                    _FechaFin = _PERIODO.FechaCorteFinal
                Else
                    _FechaInicio = _PERIODO.FechaInicial
                    _FechaFin = _PERIODO.FechaFinal
                End If

                ' A last movement that falls inside the window moves the start up to that date.
                ' Example: a window of the 1st to the 15th with a movement on the 5th becomes the
                ' 5th to the 15th. A movement outside the window leaves the window unchanged.
                If _TRABAJADOR.FechaUltimoMov >= _FechaInicio And _TRABAJADOR.FechaUltimoMov <= _FechaFin Then
                    _FechaInicio = _TRABAJADOR.FechaUltimoMov
                End If

                'Si el trabajador no esta capturado verificamos que no tenga un movimiento en ausentismo que afecte la paga

                Dim dtAus As Data.DataRow()
                ' The filter keeps rows for this worker's trimmed key, with fha194 between the two
                ' bounds inclusive and tipo equal to PP. The bounds are written as dd/MM/yyyy
                ' text.
                Dim str As String = "(cve146='" & _TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(_FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(_FechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"

                dtAus = gdtAUSENTISMOSc.Select(str)

                ' One counted row per matching record, so with no matches Cap1 and Total both
                ' become 0.
                total = dtAus.Length
                _CONCEPTOS("DPXP").Cap1 = total
                _CONCEPTOS("DPXP").Total = total

            End If


        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DVIG is the worker's days minus vacation, paternity and incapacity days. Those three Totals
    ''' must already hold this period's values. Example: 15 days with DVAC 2, DPXP 1 and DINCAP 3
    ''' gives 9.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Se usa para calcular los dias trabajados de un Trabajador
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim total As System.Int32 = 0
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            _CONCEPTOS = mCONCEPTOS


            ' A nonzero Cap1 counts as a manual entry even when Capturado is False.
            If _CONCEPTOS("DVIG").Cap1 <> 0 Or _CONCEPTOS("DVIG").Capturado = True Then
                _CONCEPTOS("DVIG").Total = _CONCEPTOS("DVIG").Cap1
            Else
                _CONCEPTOS("DVIG").Total = mTRABAJADOR_.DiasTrabajados - ((_CONCEPTOS("DVAC").Total + _CONCEPTOS("DPXP").Total + _CONCEPTOS("DINCAP").Total))
            End If
            ' The clamp also applies to captured values. Example: 15 − (10 + 3 + 5) = −3 becomes
            ' 0, and a negative Cap1 also becomes 0.
            If _CONCEPTOS("DVIG").Total < 0 Then _CONCEPTOS("DVIG").Total = 0D


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAUS follows the same capture rule as DVIG. Otherwise it takes the worker's own absence-day
    ''' count unchanged.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Se usa para calcular los dias de Ausentismo de un Trabajador
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            _CONCEPTOS = mCONCEPTOS

            If _CONCEPTOS("DAUS").Cap1 <> 0 Or _CONCEPTOS("DAUS").Capturado = True Then
                _CONCEPTOS("DAUS").Total = _CONCEPTOS("DAUS").Cap1
            Else
                _CONCEPTOS("DAUS").Total = _TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's PE absences inside the period's own start and end dates and writes the
    ''' count to DPE. The Capturado and Cap1 values are not consulted here.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Se usa para calcular los dias Permiso Especiales de un Trabajador
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dt As System.Data.DataTable
            Dim Total As Integer
            _CONCEPTOS = mCONCEPTOS
            ' Opens a modal message box with the period dates on every call. The calculation waits
            ' until the box is closed.
            MessageBox.Show("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal)
            'Pasamos a buscar los permisos especiales que hay en este periodo
            dt = _TRABAJADOR.GetAusentismos
            ' When the worker returns no table, Total keeps its default of 0, so DPE is set to 0.
            If Not IsNothing(dt) Then
                Dim dtAus As Data.DataRow()
                ' The # delimiters make DataTable.Select read the bounds as date literals in
                ' month/day/year order. Both ends are inclusive.
                Dim str As String = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                dtAus = dt.Select(str)

                Total = dtAus.Length
            End If
            ' Opens a second modal box that shows the count before it is stored.
            MessageBox.Show("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal & "  total: " & Total)

            _CONCEPTOS("DPE").Total = Total

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DDESC always takes the worker's rest-day count. There is no capture check.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Se usa para calcular los dias de Descanso de un Trabajador
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            _CONCEPTOS = mCONCEPTOS

            _CONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the paternity count, but on the global incapacity table with tipo I. It uses its
    ''' own cut-type parameter and adds a cap for one payroll type.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Se usa para calcular los dias de Incapacidad de un Trabajador
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim _FechaInicio As Date
            Dim _FechaFin As Date
            Dim total As Integer = 0

            _CONCEPTOS = mCONCEPTOS

            If _CONCEPTOS("DINCAP").Capturado Then
                _CONCEPTOS("DINCAP").Total = _CONCEPTOS("DINCAP").Cap1
            Else

                ' The parameter is trimmed before the comparison, so "A" with trailing spaces
                ' still selects the cut dates.
                If gPARAMS02.TipoCorteIncapacidades.Trim = "A" Then
                    _FechaInicio = _PERIODO.FechaCorteInicial
                    _FechaFin = _PERIODO.FechaCorteFinal
                Else
                    _FechaInicio = _PERIODO.FechaInicial
                    _FechaFin = _PERIODO.FechaFinal
                End If

                If _TRABAJADOR.FechaUltimoMov >= _FechaInicio And _TRABAJADOR.FechaUltimoMov <= _FechaFin Then
                    _FechaInicio = _TRABAJADOR.FechaUltimoMov
                End If

                Dim dtINC As Data.DataRow()
                ' Matches CLAVE_TRABAJADOR and FECHA, with inclusive dd/MM/yyyy text bounds.
                Dim str As String = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(_FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(_FechaFin, "dd/MM/yyyy") & "') and (tipo ='I')"

                dtINC = gdtINCAPACIDADES.Select(str)

                total = dtINC.Length

                ' Payroll type "1" caps the count at 6. Example: 8 matching rows give 6 for type
                ' "1" and stay 8 for any other type.
                If _TRABAJADOR.ClaveTipoNomina.Trim = "1" And total > 6 Then
                    total = 6
                End If

                _CONCEPTOS("DINCAP").Cap1 = total
                _CONCEPTOS("DINCAP").Total = total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    'Este código calcula la provisión del IMSS por medio del 
    'porcentaje y configuración que se encuentra en la tabla porcimss

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Several of these variables first hold a rate read from porcimss and are then overwritten
        ' with the money amount built from that rate. Check which meaning a variable holds before
        ' reading it mid-method.
        Dim _PERIODO As CLS_PERIODO
        Dim _trabajador As CLS_TRABAJADORc
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PORC_RETIRO As Double
        Dim PORC_CESANTIA As Double
        Dim PORC_IMSS As Double
        Dim IMSS As Double
        Dim CESANTIA As Double
        Dim RETIRO As Double
        Dim INFONAVIT As Double
        Dim APORTACIONES As Double
        Dim CUOTA_FIJA As Double
        Dim CUOTA_TOPE As Double
        Dim EXEDENTE_TOPE As Double
        Dim PDPATRONAL As Double
        Dim CRPATRONAL As Double
        Dim GUARD As Double
        Dim GasMED As Double
        Dim IVIMSS As Double
        Dim IVINFONAVIT As Double
        Dim Ausentismos As Integer
        Dim Incapacidades As Integer
        Dim SM As Double
        Dim RIESGOS_TRABAJO As Double
        Dim SMB25 As Double
        Dim SMB3 As Double

        Try
            _trabajador = mTRABAJADOR
            _PERIODO = mPERIODO
            _CONCEPTOS = mCONCEPTOS
            ' SMB25 and SMB3 are the 25-times and 3-times minimum-wage thresholds. Example: SM 100
            ' gives 2500 and 300.
            SM = gPARAMS02.SalarioMinimoDf
            SMB25 = SM * 25
            SMB3 = SM * 3

            'buscamos la configuracion actual de el esdo de porcentajes
            Dim Data As DataRow() = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' Rows are sorted by FECHA descending, so Data(0) is the newest configuration dated on
            ' or before the period start. With no such row every rate stays 0, and every amount
            ' becomes 0.
            If Data.Length > 0 Then
                Dim _row As DataRow = Data(0)
                ' The column-to-variable mapping is not one to one by name. GUARD is computed from
                ' the guard column through PORC_CESANTIA, CESANTIA from cvp through GasMED, and
                ' RIESGOS_TRABAJO holds ivst.
                CUOTA_FIJA = _row("cfp")
                EXEDENTE_TOPE = _row("cpp")
                PDPATRONAL = _row("pdp")
                CRPATRONAL = _row("crpp")
                PORC_RETIRO = _row("ivp")
                PORC_CESANTIA = _row("guard")
                RIESGOS_TRABAJO = _row("ivst")
                ' IIf evaluates both branches, and a DBNull column gives 0.
                RETIRO = IIf(IsDBNull(_row("retiro")) = False, _row("retiro"), 0)
                GasMED = IIf(IsDBNull(_row("cvp")) = False, _row("cvp"), 0)
                APORTACIONES = IIf(IsDBNull(_row("APINF")) = False, _row("APINF"), 0)
            End If

            ' DAUS and DINCAP must be calculated before this method. Their Totals set how many
            ' days each component counts.
            Ausentismos = _CONCEPTOS("DAUS").Total
            Incapacidades = _CONCEPTOS("DINCAP").Total

            'busco si tiene riesgo de trabajo
            Data = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' Only the first employer-registry row for the worker is used. Without a row the risk
            ' rate is 0, and the IMSS amount is 0.
            If Data.Length > 0 Then
                Dim _row As DataRow = Data(0)
                PORC_IMSS = _row("RIESGO_TRABAJO")
            Else
                PORC_IMSS = 0
            End If

            'Se realija el calculo del IMMS

            '-- se calcula sobre todos los dias que el trabajdor este trabajando (contra recibo)

            CUOTA_FIJA = SM * (_PERIODO.Dias - Incapacidades) * (CUOTA_FIJA / 100)

            ' The fixed quota above uses SM for every day except incapacity days. The excess
            ' applies only to integrated salary above 3 SM. Example: SM 100, salary 500, 15 days,
            ' 3 incapacity days and rate 1.1 give (500 − 300) × 12 × 0.011 = 26.4.
            If (_trabajador.SueldoIntegrado > (SMB3)) Then
                EXEDENTE_TOPE = (_trabajador.SueldoIntegrado - SMB3) * (_PERIODO.Dias - Incapacidades) * (EXEDENTE_TOPE / 100)
            Else
                EXEDENTE_TOPE = 0
            End If

            'Lo calculo del lo IMSS 
            'se calcula sobre todos los dias que el trabajdor este trabajando (contra recibo)
            PDPATRONAL = _trabajador.SueldoIntegrado * (_PERIODO.Dias - Incapacidades) * (PDPATRONAL / 100)
            ' Both shares use integrated salary over the period's days minus incapacity days.
            ' Absences are not subtracted here, unlike the components that follow.
            CRPATRONAL = _trabajador.SueldoIntegrado * (_PERIODO.Dias - Incapacidades) * (CRPATRONAL / 100)

            'se calcula solo sobre lso dias que se labora (ristesgos trabajo)
            IMSS = _trabajador.SueldoIntegrado * (_PERIODO.Dias - (Incapacidades + Ausentismos)) * (PORC_IMSS / 100)

            ' At or above 25 SM, the daily base becomes SM × RIESGOS_TRABAJO instead of the
            ' salary. Days are the period's days minus incapacity and absence days. Example: SM
            ' 100, RIESGOS_TRABAJO 25, 15 days, 2 incapacity days and 1 absence give 100 × 25 × 12
            ' × rate.
            If (_trabajador.SueldoIntegrado >= (SMB25)) Then
                'Retiro
                RETIRO = SM * RIESGOS_TRABAJO * (_PERIODO.Dias - (Incapacidades + Ausentismos)) * (PORC_RETIRO / 100)
            Else
                'Retiro
                RETIRO = (_trabajador.SueldoIntegrado) * (_PERIODO.Dias - (Incapacidades + Ausentismos)) * (PORC_RETIRO / 100)
            End If

            'se calcula solo sobre lso dias que se labora (LSS)
            'Guarderia
            GUARD = (_trabajador.SueldoIntegrado) * (_PERIODO.Dias - (Incapacidades + Ausentismos)) * (PORC_CESANTIA / 100)


            ' CESANTIA and INFONAVIT use the same 25 SM switch. INFONAVIT days are instead the
            ' DVIG + DVAC + DPEND Totals, so those must already be set.
            If (_trabajador.SueldoIntegrado >= (SMB25)) Then
                CESANTIA = SM * RIESGOS_TRABAJO * (_PERIODO.Dias - (Incapacidades + Ausentismos)) * (GasMED / 100)

                'se calcula sobre todos los dias que el trabajdor este trabajando (contra recibo)
                INFONAVIT = SM * RIESGOS_TRABAJO * (_CONCEPTOS("DVIG").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("DPEND").Total) * (APORTACIONES / 100)
            Else
                CESANTIA = (_trabajador.SueldoIntegrado) * (_PERIODO.Dias - (Incapacidades + Ausentismos)) * (GasMED / 100)

                'se calcula sobre todos los dias que el trabajdor este trabajando (contra recibo)
                INFONAVIT = (_trabajador.SueldoIntegrado) * (_CONCEPTOS("DVIG").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("DPEND").Total) * (APORTACIONES / 100)
            End If

            ' Retirement and CESANTIA are stored in their own concepts and are also included in
            ' the PIMSP total below.
            _CONCEPTOS("PROIV").Total = (RETIRO) 'retiro
            _CONCEPTOS("PROCV").Total = (CESANTIA) 'cesantia y vejez

            ' PIMSP adds eight amounts: fixed quota, excess, the two patronal shares, the risk
            ' amount, retirement, GUARD and CESANTIA.
            _CONCEPTOS("PIMSP").Total = (CUOTA_FIJA) + (EXEDENTE_TOPE) + (PDPATRONAL) + (CRPATRONAL) + IMSS + (RETIRO) + (GUARD) + (CESANTIA)

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PINFP is 5% of integrated salary times the period's days minus DAUS. Incapacity days are not
    ''' subtracted. Example: 400 × (15 − 1) × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Ausentismos As Integer
            _CONCEPTOS = mCONCEPTOS

            Ausentismos = _CONCEPTOS("DAUS").Total
            _CONCEPTOS("PINFP").Total = _TRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - Ausentismos) * (5 / 100)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Looks up the yearly bonus days for the worker's type and seniority and prorates them over
    ''' the paid days. Example: 15 bonus days, DVIG + DVAC + DPEND = 15 and daily salary 365 give 15
    ''' / 365 × 15 × 365 = 225. With no matching row the amount stays 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Completed years at the period end, plus 1.
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DiasAguinaldo As Integer
            Dim PesosAguinaldo As Double

            ' The antiguedad value is placed in quotes. Only an exact match on both the worker
            ' type and the seniority year returns a row.
            Dim Filas As Data.DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Filas.Length > 0 Then
                DiasAguinaldo = CInt(Filas(0)("dias_aguinaldo"))
                PesosAguinaldo = DiasAguinaldo / 365 * (_CONCEPTOS("DVIG").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            _CONCEPTOS("PROAG").Total = PesosAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and proration as PROAG but writes the result to AGUI. The two concepts
    ''' get the same value when both run against the same Totals.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Antiguedad As Integer
            Dim DiasAguinaldo As Integer
            Dim PesosAguinaldo As Double

            _CONCEPTOS = mCONCEPTOS
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim Filas As Data.DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Filas.Length > 0 Then
                DiasAguinaldo = CInt(Filas(0)("dias_aguinaldo"))
                PesosAguinaldo = DiasAguinaldo / 365 * (_CONCEPTOS("DVIG").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            _CONCEPTOS("AGUI").Total = PesosAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration, using the table's dias_vacaciones. Example: 12 days, 15 paid days and daily
    ''' salary 365 give 12 / 365 × 15 × 365 = 180.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim DiasVacacionen As Integer
            Dim PesosVacaciones As Double

            Dim Filas As Data.DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Filas.Length > 0 Then
                DiasVacacionen = CInt(Filas(0)("dias_vacaciones"))
                PesosVacaciones = DiasVacacionen / 365 * (_CONCEPTOS("DVIG").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            _CONCEPTOS("PVAC").Total = PesosVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation proration scaled by porcentaje_prima. Example: 12 days, 15 paid days, daily salary
    ''' 365 and 25% give 180 × 0.25 = 45. With no matching row the amount is 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Antiguedad As Integer
            Dim DiasVacacionen As Integer
            Dim PjePrima As Double
            Dim PesosPrima As Double

            _CONCEPTOS = mCONCEPTOS
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim filas As Data.DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If filas.Length > 0 Then
                DiasVacacionen = CInt(filas(0)("dias_vacaciones"))
                PjePrima = CDbl(filas(0)("porcentaje_prima"))
                PesosPrima = DiasVacacionen / 365 * (_CONCEPTOS("DVIG").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PjePrima / 100)
            End If

            _CONCEPTOS("PROPV").Total = PesosPrima

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is 2% of integrated salary times the period's days minus DAUS. DAUS must be calculated
    ''' first. Example: 400 × (15 − 1) × 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Ausentismos As Integer
            Ausentismos = _CONCEPTOS("DAUS").Total
            Dim SAR As Double

            SAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - Ausentismos) * (2 / 100)

            _CONCEPTOS("SAR").Total = SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

#Region "CALCULO"
    ''' <summary>
    ''' Recomputes PERC and NOGR from every concept in the collection. It must run after all
    ''' perception Totals are final.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Se usa para calcular las percepciones a pagar a un Trabajador
        Try
            ' Resetting first keeps repeated runs from adding on top of the previous sum, since
            ' the loop only uses +=.
            mCONCEPTOS("PERC").Total = 0D
            mCONCEPTOS("NOGR").Total = 0D

            For Each Con As CLS_CONCEPTO In mCONCEPTOS
                ' Both operands of And are evaluated, so TipoConcepto and ClaseCon are trimmed for
                ' every concept. A perception that totals and is also class AJUSTE adds to both
                ' PERC and NOGR.
                If Con.TipoConcepto.Trim = "P" And Con.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += Con.Total
                End If

                If Con.TipoConcepto.Trim = "P" And Con.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += Con.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU from every type D concept flagged to total. REDO is only reset to 0 here.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Se usa para calcular las deducciones a pagar a un Trabajador
        Try
            ' The reset matters because the loop only adds. Without it a second run would double
            ' DEDU.
            mCONCEPTOS("DEDU").Total = 0D
            mCONCEPTOS("REDO").Total = 0D

            For Each Con As CLS_CONCEPTO In mCONCEPTOS
                If Con.TipoConcepto.Trim = "D" And Con.Totaliza And Con.Total <> 0D Then
                    mCONCEPTOS.Item("DEDU").Total += Con.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
