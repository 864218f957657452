' Computes per-worker payroll day counts and related amounts for one period, writing each result
' into the Cap1 and Total fields of named entries in the concept collection rather than returning
' it. The absence counters filter global tables (gdtFALTAS, gdtAUSENTISMOSc, gdtVACACIONES) or the
' worker's own absence table by worker key, a date window and a type code, and then count the
' matching rows. Later methods combine those counts into DAUS, DVIG, DNOM and SEPD, and then into
' prevision social, exempt and deductible totals. Settings come from gPARAMS02, chiefly
' PagoVigencia ("SI"/"NO"), which switches between counting absences and deriving days from
' existing totals. Because each method reads totals that others write, results depend on call
' order: DNOM reads SEPD while SEPD reads DNOM and DVIG, and the exempt split reads EXEN. Every
' method catches its own exceptions and shows the message in a dialog instead of propagating it.
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports ESPIRIT_INTERFACE
Imports CONSOFT_APP_RULES
Imports System.Windows.Forms.ListViewItem
Imports System.Drawing.Imaging

Partial Public Class CLS_NASAF
    Implements I_FORMULARIO


#Region " Calculo de Dias Trabajados "
    '****************************************************************************************************************************************
    '   CALCULO DE DIAS DE RETARDO
    '****************************************************************************************************************************************
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type "R" rows for the worker in gdtFALTAS inside the chosen window and stores the
        ' count in both Cap1 and Total of DIASR. When PagoVigencia is "SI" nothing is counted and
        ' DIASR keeps whatever it already held.
        Try
            Dim PERSONA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mFALTAS As Integer = 0

            ' A Capturado entry takes its Cap1 as the total and skips the count entirely, so a
            ' captured value is never capped or recounted.
            If CONCEPTOS("DIASR").Capturado = True Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWhere As String
                Dim a_Faltas() As DataRow
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date

                '   Calculo de Dias Respecto a la quincena del Periodo
                If gPARAMS02.TipoCorteAusentismo = "A" Then    'Por Anio
                    ' With cut-off type "A" the window is the period's cut-off range; any other
                    ' value uses the period's own start and end dates.
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                '   Verifica fecha de baja
                If PERSONA.FechaUltimoMov >= mFechaInicial And PERSONA.FechaUltimoMov <= mFechaFinal Then mFechaInicial = PERSONA.FechaUltimoMov

                ' If the worker's last movement date fell inside the window, the window now starts
                ' on that date, so only later rows count; for example, a window from the 1st to
                ' the 15th with a last movement on the 8th counts the 8th to the 15th. The filter
                ' matches the trimmed worker key, fha194 bounds written as day/month/year text,
                ' and the type code.
                mWhere = "(cve146='" & PERSONA.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "R" & "')"
                ' Select returns one row per matching record, so the count is the number of
                ' recorded days; no match gives an empty array and a count of 0.
                a_Faltas = gdtFALTAS.Select(mWhere)
                mFALTAS = a_Faltas.Length

                ' For payroll type "1" the count is capped at 6, so 8 matching rows store 6; other
                ' payroll types keep the full count.
                If PERSONA.ClaveTipoNomina.Trim = "1" And mFALTAS > 6 Then mFALTAS = 6

                ' Cap1 is written too because DAUS sums the Cap1 values of the absence kinds as
                ' well as their totals.
                CONCEPTOS("DIASR").Cap1 = mFALTAS
                CONCEPTOS("DIASR").Total = mFALTAS
            End If

        Catch ex As Exception
            ' The error is shown with the method name and swallowed; DIASR keeps whatever was
            ' written before the failure.
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE DIAS DE SUSPENSION
    '****************************************************************************************************************************************
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same steps as c_DIASR_DiasRetardo, counting type "S" rows of gdtFALTAS into both fields
        ' of DIASS, with the same Capturado shortcut and PagoVigencia gate.
        Try
            Dim PERSONA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mFALTAS As Integer = 0

            If CONCEPTOS("DIASS").Capturado = True Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWhere As String
                Dim a_Faltas() As DataRow
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date

                '   Calculo de Dias Respecto a la quincena del Periodo
                If gPARAMS02.TipoCorteAusentismo = "A" Then    'Por Anio
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                '   Verifica fecha de baja
                If PERSONA.FechaUltimoMov >= mFechaInicial And PERSONA.FechaUltimoMov <= mFechaFinal Then mFechaInicial = PERSONA.FechaUltimoMov

                mWhere = "(cve146='" & PERSONA.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "S" & "')"
                a_Faltas = gdtFALTAS.Select(mWhere)
                mFALTAS = a_Faltas.Length

                ' As with DIASR, payroll type "1" never stores more than 6 suspension days.
                If PERSONA.ClaveTipoNomina.Trim = "1" And mFALTAS > 6 Then mFALTAS = 6

                CONCEPTOS("DIASS").Cap1 = mFALTAS
                CONCEPTOS("DIASS").Total = mFALTAS
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE DIAS DE AUSENTISMO
    '****************************************************************************************************************************************
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the five absence kinds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, Cap1 to Cap1
        ' and Total to Total. It reads those entries as they stand, so their calculators must have
        ' run first. There is no Capturado check, so DAUS is overwritten whenever PagoVigencia is
        ' "NO".
        Try
            Dim PERSONA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mAUSENTISMOS As Integer = 0

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date

                '   Calculo de Dias Respecto a la quincena del Periodo
                If gPARAMS02.TipoCorteAusentismo = "A" Then    'Por Anio
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                '   Verifica fecha de baja
                If PERSONA.FechaUltimoMov >= mFechaInicial And PERSONA.FechaUltimoMov <= mFechaFinal Then mFechaInicial = PERSONA.FechaUltimoMov

                '   Dias de ausentismos
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                ' c_DNOM_DiasDeNomina and c_SEPD_SeptimoDia can later rewrite DAUS with a sum that
                ' also includes DINCAP, DIASM and DIAST, so this five-term value lasts only until
                ' one of them runs.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE DPE
    '****************************************************************************************************************************************
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts the worker's "PE" absences from the table returned by GetAusentismos within the
        ' period's own dates. It ignores the cut-off setting, PagoVigencia and any Capturado flag,
        ' and writes the count to DPE.Total only.
        Try
            '   Obtiene los ausentismos con clave Permiso Especial en el periodo
            Dim PERSONA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dtResult As DataTable = PERSONA.GetAusentismos
            Dim aWhere As String
            Dim aDataRow() As DataRow
            Dim TotalAusentismos As Integer

            '   Obtiene los ausentismos con clave PE en el rango de fecha
            If Not (dtResult Is Nothing) Then
                ' Dates are written as #MM/dd/yyyy# literals, the DataTable expression form for
                ' date constants, so both bounds are inclusive date comparisons.
                aWhere = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " &
                         "(fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                         "(tipo_ausentismo IN ('PE'))"
                aDataRow = dtResult.Select(aWhere)
                TotalAusentismos = aDataRow.Length
            End If

            ' When GetAusentismos returns Nothing, the Integer count keeps its default of 0, so
            ' DPE.Total is set to 0 rather than left unchanged.
            CONCEPTOS("DPE").Total = TotalAusentismos

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE DIAS DE PERMISSO CON SUELDO
    '****************************************************************************************************************************************
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type "C" rows in gdtAUSENTISMOSc, using the same window and last-movement rule as
        ' the absence counters. It stores the count in DIASC.Total only: Cap1 is not touched and
        ' no payroll type is capped.
        Try
            Dim PERSONA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDECANSOS As Integer = 0

            If CONCEPTOS("DIASC").Capturado = True Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWhere As String
                Dim aFaltas() As DataRow
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date

                '   Calculo de Dias Respecto a la quincena del Periodo
                If gPARAMS02.TipoCorteAusentismo = "A" Then    'Por Anio
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                '   Verifica fecha de baja
                If PERSONA.FechaUltimoMov >= mFechaInicial And PERSONA.FechaUltimoMov <= mFechaFinal Then mFechaInicial = PERSONA.FechaUltimoMov

                mWhere = "(cve146='" & PERSONA.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "C" & "')"
                aFaltas = gdtAUSENTISMOSc.Select(mWhere)
                mDECANSOS = aFaltas.Length
                CONCEPTOS("DIASC").Total = mDECANSOS
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE DIAS DE DESCANSO
    '****************************************************************************************************************************************
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same as c_DIASC_DiasPermisoConSueldo, but counts type "D" rows of gdtAUSENTISMOSc into
        ' DDESC.Total.
        Try
            Dim PERSONA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDECANSOS As Integer = 0

            If CONCEPTOS("DDESC").Capturado = True Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWhere As String
                Dim aFaltas() As DataRow
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date

                '   Calculo de Dias Respecto a la quincena del Periodo
                If gPARAMS02.TipoCorteAusentismo = "A" Then    'Por Anio
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                '   Verifica fecha de baja
                If PERSONA.FechaUltimoMov >= mFechaInicial And PERSONA.FechaUltimoMov <= mFechaFinal Then mFechaInicial = PERSONA.FechaUltimoMov

                mWhere = "(cve146='" & PERSONA.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "D" & "')"
                aFaltas = gdtAUSENTISMOSc.Select(mWhere)
                mDECANSOS = aFaltas.Length
                CONCEPTOS("DDESC").Total = mDECANSOS
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE DIAS DE DESCANSO POR VACACIONES
    '****************************************************************************************************************************************
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same as c_DIASC_DiasPermisoConSueldo, but counts type "X" rows of gdtAUSENTISMOSc into
        ' DIASX.Total.
        Try
            Dim PERSONA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDECANSOS As Integer = 0

            If CONCEPTOS("DIASX").Capturado = True Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mWhere As String
                Dim aFaltas() As DataRow
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date

                '   Calculo de Dias Respecto a la quincena del Periodo
                If gPARAMS02.TipoCorteAusentismo = "A" Then    'Por Anio
                    mFechaInicial = PERIODO.FechaCorteInicial
                    mFechaFinal = PERIODO.FechaCorteFinal
                Else
                    mFechaInicial = PERIODO.FechaInicial
                    mFechaFinal = PERIODO.FechaFinal
                End If

                '   Verifica fecha de baja
                If PERSONA.FechaUltimoMov >= mFechaInicial And PERSONA.FechaUltimoMov <= mFechaFinal Then mFechaInicial = PERSONA.FechaUltimoMov

                mWhere = "(cve146='" & PERSONA.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "X" & "')"
                aFaltas = gdtAUSENTISMOSc.Select(mWhere)
                mDECANSOS = aFaltas.Length
                CONCEPTOS("DIASX").Total = mDECANSOS
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE DIAS DE VACACIONES
    '****************************************************************************************************************************************
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts vacation rows (CLAVE_AUSENTISMO "V") for the worker in gdtVACACIONES. Unlike the
        ' other counters it runs whatever the value of PagoVigencia, and its window follows
        ' TipoCorteVacaciones instead of TipoCorteAusentismo.
        Try
            Dim PERSONA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDECANSOS As Integer = 0

            If CONCEPTOS("DVAC").Capturado = True Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                Exit Function
            End If

            Dim mWhere As String
            Dim aFaltas() As DataRow
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date

            '   Calculo de Dias Respecto a la quincena del Periodo
            If gPARAMS02.TipoCorteVacaciones = "A" Then    'Por Anio
                mFechaInicial = PERIODO.FechaCorteInicial
                mFechaFinal = PERIODO.FechaCorteFinal
            Else
                mFechaInicial = PERIODO.FechaInicial
                mFechaFinal = PERIODO.FechaFinal
            End If

            '   Verifica fecha de baja
            If PERSONA.FechaUltimoMov >= mFechaInicial And PERSONA.FechaUltimoMov <= mFechaFinal Then mFechaInicial = PERSONA.FechaUltimoMov

            ' This table uses different column names (CLAVE_TRABAJADOR, FECHA, CLAVE_AUSENTISMO)
            ' but the same day/month/year text bounds as the absence filters.
            mWhere = "(CLAVE_TRABAJADOR='" & PERSONA.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='" & "V" & "')"
            aFaltas = gdtVACACIONES.Select(mWhere)
            mDECANSOS = aFaltas.Length
            ' DVAC.Total feeds DVIG and DNOM, which both subtract it from the worker's
            ' DiasTrabajados.
            CONCEPTOS("DVAC").Total = mDECANSOS

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)

        End Try
    End Function
#End Region

#Region " Calculo de Dias Nomina "
    '****************************************************************************************************************************************
    '   CALCULO DE DIAS DE VIGENCIA
    '****************************************************************************************************************************************
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'esta funcion calcula el numero de dias laborados en el periodo
        '----------------------------------------------------------------------------------------------
        Dim PERSONA As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mASISTIDOS As Double = 0.0
        Dim mFALTAS As Double = 0.0
        ' DVIG is the worker's DiasTrabajados minus the days covered by vacation, paid leave and
        ' DPXP, with a floor of 0. Absences are not subtracted here; they matter only for the
        ' quincena override.
        Try
            PERSONA = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
                Exit Function
            End If

            'Calculo de Dias Efectivos de Laborados
            mASISTIDOS = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
            ' mFALTAS sums the five absence totals but is used only in the override test, never
            ' subtracted.
            mFALTAS = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            ' Example: DiasTrabajados 15, DVAC 3, DIASC 1 and DPXP 0 give DVIG 11.
            CONCEPTOS("DVIG").Total = PERSONA.DiasTrabajados - mASISTIDOS

            'En las nominas quincenales, con 15 o mas faltas la vigencia es de 15
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Mid(...,1,1) takes the first character of Categoria. When it is "Q" and absences
                ' reach 15 (say 16), DVIG is set to exactly 15, replacing the subtraction result.
                If (Mid(PERIODO.Categoria, 1, 1) = "Q" And mFALTAS >= 15) Then CONCEPTOS("DVIG").Total = 15
            End If

            ' The floor applies after the override, so a negative difference such as 2 − 5 stores
            ' 0.
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & PERSONA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE DIAS NOMINA
    '****************************************************************************************************************************************
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERSONA As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mASISTIDOS As Double = 0.0
        Dim mAUSENTISMOS As Double = 0.0
        Dim mNOMINA As Double = 0.0
        ' Resolves DNOM in priority order. A captured DNOM wins and is also pushed into
        ' DVIG.Total. Otherwise a captured DVIG is copied, which relies on c_DVIG_DiasTrabajados
        ' having already moved its Cap1 into Total. Otherwise DNOM is computed from DiasTrabajados
        ' by one of two formulas chosen by PagoVigencia.
        Try
            PERSONA = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DNOM").Capturado = True Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                ' This overwrites DVIG.Total, so any DVIG computed earlier is replaced by the
                ' captured DNOM value.
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                If CONCEPTOS("DVIG").Capturado = True Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        CONCEPTOS("DNOM").Total = PERSONA.DiasTrabajados - CONCEPTOS("DVAC").Total    'Vacaciones

                        mNOMINA = CONCEPTOS("DNOM").Total
                        ' mAUSENTISMOS and mASISTIDOS are still 0 in this branch, so the result is
                        ' DiasTrabajados − DVAC + SEPD; for example, 15 − 2 + 2.5 = 15.5.
                        ' SEPD.Total is read as it stands, so the outcome depends on whether
                        ' c_SEPD_SeptimoDia has already run.
                        CONCEPTOS("DNOM").Total = (mNOMINA - (mAUSENTISMOS + mASISTIDOS)) + CONCEPTOS("SEPD").Total
                    Else

                        ' The base adds SEPD to DiasTrabajados and then removes vacation and
                        ' paid-leave days; for example, 15 + 0 − (2 + 1) = 12 before absences.
                        mNOMINA = PERSONA.DiasTrabajados + CONCEPTOS("SEPD").Total
                        mAUSENTISMOS = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        mASISTIDOS = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DNOM").Total = mNOMINA - mAUSENTISMOS

                        ' This intermediate floor comes before absences are subtracted; the final
                        ' floor after the If handles a negative result of that subtraction.
                        If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

                        ' Each of the eight absence kinds gets Cap1 set equal to its Total, so
                        ' both fields agree before DAUS sums them.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                        ' DAUS here covers eight kinds, adding DINCAP, DIASM and DIAST to the five
                        ' used by c_DAUS_DiasDeAusentismos, and replaces that method's values.
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        ' Continuing the example: 12 − DAUS 3 (DIASF 3, all others 0) gives DNOM
                        ' 9; if absences exceed the base, the floor below stores 0.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                    End If
                End If
            End If

            ' This floor applies to every branch, including a captured DNOM, but DVIG.Total copied
            ' from a captured value is not floored.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & PERSONA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE SEPTIMO DIA
    '****************************************************************************************************************************************
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERSONA As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mVACACIONES As Object
        Dim mDISC As Integer = 0

        ' Converts days into seventh-day pay at one day per six: Cap1 comes from DNOM and Total
        ' from DVIG. Because DNOM itself reads SEPD.Total, the values seen depend on which of the
        ' two runs first.
        Try
            PERSONA = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mVACACIONES = CONCEPTOS("DNOM").Total / 6
            Else
                mVACACIONES = CONCEPTOS("DVIG").Total / 6
            End If

            ' Example: DNOM 6 gives SEPD.Cap1 1, and DVIG 12 gives SEPD.Total 2.
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

            'para la quincena #2 de febrero que tiene siete dias que no se pague septimo dia 
            If PERIODO.Dias = 7 Then
                ' A period of exactly 7 days zeroes both SEPD fields, overriding the division
                ' above.
                CONCEPTOS("SEPD").Cap1 = 0
                CONCEPTOS("SEPD").Total = 0
            End If

            ' DAUS.Total is rewritten whatever it held before: it becomes the eight-kind absence
            ' sum when PagoVigencia is "NO" and the fixed 7 when it is "SI". DAUS.Cap1 is left
            ' unchanged.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Semana de trabajo de lunes a sabado de 8 horas.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
                CONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & PERSONA.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE PREVISION SOCIAL
    '****************************************************************************************************************************************
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Adds to the total of concept 49 the totals of every type "P" concept whose key appears
        ' in the comma-separated list gPARAMS02.ConceptosPrevisionSocial, then copies the result
        ' to EX49.
        Try
            Dim PERSONA As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mUNIDAD As Double
            Dim mPREVISON As Double
            Dim mDIAS As Integer
            Dim mWHERE As CLS_CONCEPTO

            'Toma el valor del salario minimo o  UMA
            mDIAS = CInt(CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total)
            mUNIDAD = CDbl(IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            mPREVISON = mUNIDAD * mDIAS
            mPREVISON = Decimal.Truncate(mPREVISON)

            ' 49.Total is not reset first, so the matched totals are added onto whatever it holds
            ' on entry; running this twice in a pass adds them twice.
            For Each mWHERE In mCONCEPTOS
                ' Spaces are stripped from the setting before the commas are added, so a list
                ' written as "10, 12" still matches key 12.
                Dim comp As String = "," & mWHERE.Clave.Trim & ","
                ' InStr returns a position and the Boolean becomes -1, so the bitwise And is
                ' non-zero only when the key is found and the type is "P". The key is searched
                ' between commas, so only a whole key matches: "10,12" matches "12" but not "2".
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", comp) And mWHERE.TipoConcepto.Trim = "P") Then CONCEPTOS("49").Total += mWHERE.Total
            Next

            ' EX49 receives the final sum, including whatever 49 held before the loop.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total    ' Para el exento del IMSS

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   EXENTOS EN NOMINA 
    '****************************************************************************************************************************************
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sums the Exento amount of each perception with a non-zero Total, plus concept 49
        ' whatever its type or total, and writes the sum to EXEN.Total, replacing the previous
        ' value.
        Try
            Dim mWHERE As CLS_CONCEPTO
            Dim mTOTAL As Double = 0.0
            For Each mWHERE In mCONCEPTOS
                ' And binds tighter than Or, so the test reads (type "P" and Total ≠ 0) or key
                ' "49". A perception with Total 0 is skipped even when its Exento is not zero.
                ' Example: P with Total 500 and Exento 200, P with Total 0 and Exento 50, and 49
                ' with Exento 80 give 280.
                If mWHERE.TipoConcepto.Trim = "P" And mWHERE.Total <> 0 Or mWHERE.Clave.Trim = "49" Then mTOTAL += mWHERE.Exento
            Next
            mCONCEPTOS("EXEN").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   EXENTO DEDUCIBLE Y NO DEDUCIBLE
    '****************************************************************************************************************************************
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Splits EXEN.Total into a deductible part set by the percentage FactorSubcidio and the
        ' remainder. It reads EXEN, so c_EXEN_EXENTOS_NOMINA_ must run first.
        Try
            Dim mFACTOR As Double
            Dim mEXEN As Double
            Dim mSUBSIDIO As Double
            Dim mEXNDE As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' With a factor of 0 the method returns before writing, so EXDED and EXNDE keep their
            ' previous values instead of becoming 0 and EXEN.
            If gPARAMS02.FactorSubcidio = 0 Then Exit Function
            mFACTOR = gPARAMS02.FactorSubcidio / 100
            mEXEN = CONCEPTOS("EXEN").Total
            ' Example: FactorSubcidio 53 and EXEN 1000 give a factor of 0.53, EXDED 530 and EXNDE
            ' 470; the two parts always add back to EXEN.
            mSUBSIDIO = mEXEN * mFACTOR
            mEXNDE = mEXEN - mSUBSIDIO

            CONCEPTOS("EXDED").Total = mSUBSIDIO    'EXENTO DEDUCIBLE
            CONCEPTOS("EXNDE").Total = mEXNDE    'EXENTO NO DEDUCIBLE

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    '   CALCULO DE LA PERCEPCION GRAVADA
    '****************************************************************************************************************************************
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' All work is delegated to GENERA_PERCEPCION_GRAVADA_ with the same three arguments; any
        ' exception it raises is caught here and shown under this method's name.
        Try
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
