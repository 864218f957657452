' Computes payroll concept values for one worker and one period, reading inputs from the shared
' concept collection and writing results into named concepts' Total, plus Cap1 for SEPD. The
' methods depend on each other only through those totals, so call order matters. DVIG must exist
' before SEPD, DAUS and DINCAP before the IMSS, INFONAVIT and SAR provisions, and PERC must run
' last to see every perception. Rates and day tables come from globals such as gPARAMS02,
' dbPORCIMSS, dbTIPOSINTEGRACION and gdtREgPATRONALES. Each method catches its own exceptions and
' shows a message box, so a failed step leaves its concept at whatever value it already held.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.constantes
Imports LORVAVEX.ESPIRIT.DAL
Imports LORVAVEX.ESPIRIT.logic
Imports LORVAVEX.ESPIRIT.ENTIDADES

Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO

#Region "DIAS DE VIGENCIA    "
    ''' <summary>
    ''' A captured DVIG is taken as typed in Cap1; otherwise DVIG is worked days minus DVAC, DIASC
    ''' and DPXP days, clamped at zero. Example: 15 worked days, DVAC 2 and DPXP 1 give 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            Dim DiasVigencia As Double = 0
            Dim DiasafectEfecDias As Double = 0

            ' Capture always wins, and the zero clamp below is skipped on this path, so a negative
            ' Cap1 passes through unchanged.
            If CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            Else
                DiasVigencia = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPXP").Total
                ' This absence sum feeds only the quincenal check below and is never subtracted
                ' from DVIG.
                DiasafectEfecDias = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - DiasVigencia

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Only the first letter of the category is tested. Example: 15 worked days,
                    ' DVAC 2, DIASF 10 and DIASO 6 give DVIG 13 first; because the absences total
                    ' 16, which is more than 15, DVIG is reset to the full 15.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And (DiasafectEfecDias > TRABAJADOR.DiasTrabajados) Then
                        CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados
                    End If
                End If
                ' The clamp runs after the override above. Example: 10 worked days with 12
                ' vacation days would give −2 and is stored as 0.
                If CONCEPTOS.Item("DVIG").Total < 0 Then
                    CONCEPTOS.Item("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the seventh-day pay days as one sixth of a day count, and also sets DAUS. DVIG must
    ''' already be computed. Example: DVIG 12 gives a SEPD Total of 2. DAUS is also written by
    ''' c_DAUS_DiasAusentismos, so whichever of the two runs later decides its value.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            Dim SEPD As Object
            Dim mesFin As Integer = 0

            If gPARAMS02.PagoVigencia = "NO" Then
                SEPD = CONCEPTOS.Item("DNOM").Total / 6
            Else    'pago arrastre
                SEPD = (CONCEPTOS.Item("DVIG").Total) / 6
            End If

            ' Cap1 always holds the DNOM-based figure and Total the DVIG-based figure, whatever
            ' PagoVigencia says.
            CONCEPTOS.Item("SEPD").Cap1 = CONCEPTOS.Item("DNOM").Total / 6
            CONCEPTOS.Item("SEPD").Total = CONCEPTOS.Item("DVIG").Total / 6

            'dias 7
            If (PERIODO.Dias = 7) Then
                ' Seven-day periods get no seventh day at all, so both fields are forced to zero
                ' after being set above.
                CONCEPTOS.Item("SEPD").Cap1 = 0
                CONCEPTOS.Item("SEPD").Total = 0
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' Without PagoVigencia, DAUS becomes the sum of eight absence-type day totals,
                ' including DINCAP. Those totals must already be computed, or stale values are
                ' added.
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
            Else
                ' With PagoVigencia enabled, DAUS is set to a flat 7 regardless of actual
                ' absences.
                CONCEPTOS.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS DE AUSENTISMO         "
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' A nonzero Cap1 or the Capturado flag selects the manual value; a captured zero still
            ' overrides the worker's own figure.
            If CONCEPTOS.Item("DAUS").Cap1 <> 0 Or CONCEPTOS.Item("DAUS").Capturado Then
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DAUS").Cap1
            Else
                ' Otherwise DAUS comes straight from the worker object, replacing any value
                ' c_SEPD_SeptimoDia wrote if this runs after it.
                CONCEPTOS.Item("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function
#End Region

#Region "DIAS DE PERMISO ESPECIAL (PE/PG/PQ)  "
    ''' <summary>
    ''' Counts absence rows of type 'PE' dated inside the period, both ends inclusive, and stores
    ''' the count in DPE. Each row counts once, so two rows on the same date count as two days.
    ''' Example: rows on days 3 and 10 of a 1–15 period, plus one on day 20, give 2.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasAusentismo As Integer
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim TABLA As DataTable = TRABAJADOR.GetAusentismos()
            Dim ROWS() As DataRow
            Dim FILTRO As String

            ' When the worker has no absence table, DiasAusentismo keeps its default of 0, so DPE
            ' is written as 0 rather than left unchanged.
            If TABLA IsNot Nothing Then
                ' Dates are written as #MM/dd/yyyy# literals in the DataTable filter expression so
                ' the comparison is done on dates and not on text.
                FILTRO = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" &
                         Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                ROWS = TABLA.Select(FILTRO)

                DiasAusentismo = ROWS.Length
            End If

            CONCEPTOS.Item("DPE").Total = DiasAusentismo
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)

        End Try
    End Function
#End Region

#Region "DIAS DE DESCANSO          "
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Rest days are copied from the worker with no capture override, unlike DAUS and
            ' DINCAP.
            CONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS DE INCAPACIDAD        "
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same rule as DAUS: a nonzero Cap1 or the captured flag wins over the worker's
            ' disability days.
            If CONCEPTOS.Item("DINCAP").Cap1 <> 0 Or CONCEPTOS.Item("DINCAP").Capturado Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
            Else
                CONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISION IMSS"
    ''' <summary>
    ''' Builds the IMSS provision from eight parts, each a base times a day count times a percentage
    ''' rate, and also writes PROIV and PROCV. Disability days (DINCAP) reduce every part. Other
    ''' absences (DAUS minus DINCAP) reduce only the later parts. Example: 15-day period, DINCAP 2
    ''' and DAUS 3 give 13 days for the first four parts and 12 for the rest.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ROW As DataRow
            Dim ROWS() As DataRow

            Dim UMA As Double
            Dim TOPE_CUOTA_FIJA As Double
            Dim TOPE_PRESTACIONES_ESPECIE As Double
            Dim TOPE_IMSS As Double
            Dim CESANTIA_PATRON As Double
            Dim CESANTIA_TRABAJADOR As Double
            Dim RETIRO As Double
            Dim CESANTIA_INFONAVIT As Double
            Dim CV_INFONAVIT As Double
            Dim GUARDERIA As Double
            Dim RETIRO_TRABAJADOR As Double
            Dim CV_TRABAJADOR As Double
            Dim APINF As Double

            Dim iDias As Integer
            Dim iDiasIncapacidades As Integer

            Dim DAB As Double
            Dim TOTAL_PRESTACIONES_EN_ESPECIE As Double
            Dim PRESTACIONES_EN_DINERO As Double
            Dim GUARDERIA_P As Double
            Dim RIESGO_TRABAJO As Double

            Dim tPROVISION_MES As Double
            Dim tPROVISION_CESANTIA As Double
            Dim tPROVISION_CV As Double
            Dim tINFONAVIT As Double
            Dim tCSST As Double

            ' The base is the daily UMA when the PIMSP concept is flagged "SI", otherwise the
            ' minimum wage. The two caps below are 25 times and 3 times this base.
            UMA = CDbl(IIf(CONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            TOPE_CUOTA_FIJA = UMA * 25
            TOPE_PRESTACIONES_ESPECIE = UMA * 3

            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            Dim mesFin As Integer = 0


            ' Takes the newest rate row dated no later than the current clock time, not the period
            ' date. With no row, every rate stays 0 and every part is 0.
            ROWS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            If ROWS.Length > 0 Then
                ROW = ROWS(0)
                TOPE_IMSS = ROW("cfp")
                CESANTIA_PATRON = ROW("cpp")
                CESANTIA_TRABAJADOR = ROW("pdp")
                RETIRO = ROW("crpp")
                CESANTIA_INFONAVIT = ROW("ivp")
                GUARDERIA = ROW("guard")
                CV_INFONAVIT = ROW("ivst")
                RETIRO_TRABAJADOR = IIf(Not IsDBNull(ROW("retiro")), ROW("retiro"), 0)
                CV_TRABAJADOR = IIf(Not IsDBNull(ROW("cvp")), ROW("cvp"), 0)
                APINF = IIf(Not IsDBNull(ROW("APINF")), ROW("APINF"), 0)
            End If

            ' If DAUS is smaller than DINCAP this goes negative, and the later day counts grow
            ' instead of shrinking.
            iDias = CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DINCAP").Total
            iDiasIncapacidades = CONCEPTOS.Item("DINCAP").Total

            ' Takes the rate in the RIESGO_TRABAJO column from the first registry row for this
            ' worker key. With no row it is 0, which zeroes tINFONAVIT.
            ROWS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If ROWS.Length > 0 Then
                ROW = ROWS(0)
                DAB = ROW("RIESGO_TRABAJO")
            Else
                DAB = 0
            End If

            'cuota fija
            TOTAL_PRESTACIONES_EN_ESPECIE = UMA * (PERIODO.Dias + mesFin - iDiasIncapacidades) * (TOPE_IMSS / 100)

            ' Only the part of the integrated salary above 3 times the base is charged. Example:
            ' salary 400 and base 100 leave 100 per day, times 13 days, times the cpp rate.
            If mTRABAJADOR.SueldoIntegrado > TOPE_PRESTACIONES_ESPECIE Then
                PRESTACIONES_EN_DINERO = (mTRABAJADOR.SueldoIntegrado - TOPE_PRESTACIONES_ESPECIE) * (PERIODO.Dias + mesFin - iDiasIncapacidades) * (CESANTIA_PATRON / 100)
            Else
                PRESTACIONES_EN_DINERO = 0
            End If

            GUARDERIA_P = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mesFin - iDiasIncapacidades) * (CESANTIA_TRABAJADOR / 100)

            RIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mesFin - iDiasIncapacidades) * (RETIRO / 100)

            tINFONAVIT = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mesFin - (iDiasIncapacidades + iDias)) * (DAB / 100)

            ' At or above 25 times the base, the salary is replaced by the base multiplied by the
            ' ivst-column value. The same switch is repeated for the cesantía part below.
            If mTRABAJADOR.SueldoIntegrado >= TOPE_CUOTA_FIJA Then
                tPROVISION_MES = UMA * CV_INFONAVIT * (PERIODO.Dias - (iDiasIncapacidades + iDias)) * (CESANTIA_INFONAVIT / 100)
            Else
                tPROVISION_MES = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mesFin - (iDiasIncapacidades + iDias)) * (CESANTIA_INFONAVIT / 100)
            End If

            tCSST = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mesFin - (iDiasIncapacidades + iDias)) * (GUARDERIA / 100)

            If mTRABAJADOR.SueldoIntegrado >= TOPE_CUOTA_FIJA Then
                tPROVISION_CESANTIA = UMA * CV_INFONAVIT * (PERIODO.Dias + mesFin - (iDiasIncapacidades + iDias)) * (CV_TRABAJADOR / 100)
                tPROVISION_CV = UMA * CV_INFONAVIT * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + mesFin) * (APINF / 100)
            Else
                tPROVISION_CESANTIA = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mesFin - (iDiasIncapacidades + iDias)) * (CV_TRABAJADOR / 100)
                tPROVISION_CV = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + mesFin) * (APINF / 100)
            End If

            CONCEPTOS.Item("PROIV").Total = tPROVISION_MES
            CONCEPTOS.Item("PROCV").Total = tPROVISION_CESANTIA
            ' The sum has eight terms; tPROVISION_CV is computed but is not one of them.
            CONCEPTOS.Item("PIMSP").Total = TOTAL_PRESTACIONES_EN_ESPECIE + PRESTACIONES_EN_DINERO + GUARDERIA_P + RIESGO_TRABAJO + tINFONAVIT + tPROVISION_MES + tCSST + tPROVISION_CESANTIA
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISION INFONAVIT"
    ''' <summary>
    ''' INFONAVIT provision is 5% of the integrated salary over the period days plus mesFin minus
    ''' DAUS days, so DAUS must be computed first. Example: salary 500, 15 days, mesFin 1 and DAUS 2
    ''' give 500 × 14 × 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim iDiasAusentismo As Integer

            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            Dim mesFin As Integer = 0

            ' mesFin adds one day only when all five hold: the start month has 31 days, the
            ' category starts with "Q", the period ends the month, the worker type starts with
            ' "C", and PagoConfianza is on. The same test is repeated in the AGUI, PVAC and SAR
            ' methods.
            If (DiasMes = 31) And (Mid(PERIODO.Categoria, 1, 1) = "Q") And (PERIODO.IsMesFin) And (Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                mesFin = 1
            End If
            iDiasAusentismo = CONCEPTOS.Item("DAUS").Total
            CONCEPTOS.Item("PINFP").Total = (TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mesFin - iDiasAusentismo)) * 0.05
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISION AGUINALDO"

    ''' <summary>
    ''' Aguinaldo provision: the table's aguinaldo days for this worker type and seniority year,
    ''' spread over 365, times DNOM plus DPEND days, times the daily salary. Example: 15 days, DNOM
    ''' 15 and a daily salary of 300 give 15/365 × 15 × 300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Completed years plus one, so the first year is 1. A hire in December is still in
            ' year 1 in the following January.
            Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ROWS() As DataRow

            Dim diasaguinaldo As Integer
            Dim precio_aguinaldo As Double
            Dim ROW As DataRow

            ' Seniority is matched as a quoted value. If no row has this type and year, the result
            ' stays 0 and PROAG is written as 0.
            ROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If ROWS.Length > 0 Then
                ROW = ROWS(0)
                diasaguinaldo = ROW("dias_aguinaldo")
                precio_aguinaldo = ((diasaguinaldo / 365) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS.Item("PROAG").Total = precio_aguinaldo
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AGUINALDO ANUAL"

    ''' <summary>
    ''' Same formula as PROAG, but adds the mesFin day and writes AGUI. Example: 15 days, DNOM 15,
    ''' mesFin 1 and daily salary 300 give 15/365 × 16 × 300 ≈ 197.26.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            Dim mesFin As Integer = 0

            If (DiasMes = 31) And (Mid(PERIODO.Categoria, 1, 1) = "Q") And (PERIODO.IsMesFin) And (Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                mesFin = 1
            End If

            Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ROWS() As DataRow

            Dim diasaguinaldo As Integer
            Dim precio_aguinaldo As Double
            Dim ROW As DataRow

            ROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If ROWS.Length > 0 Then
                ROW = ROWS(0)
                diasaguinaldo = ROW("dias_aguinaldo")
                precio_aguinaldo = ((diasaguinaldo / 365) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + mesFin)) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS.Item("AGUI").Total = precio_aguinaldo
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISION VACACIONES"

    ''' <summary>
    ''' Vacation provision uses the table's dias_vacaciones in place of aguinaldo days and also adds
    ''' mesFin. Example: 12 days, DNOM 15, mesFin 1 and daily salary 300 give 12/365 × 16 × 300 ≈
    ''' 157.81. A missing table row leaves PVAC at 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            Dim mesFin As Integer = 0

            If (DiasMes = 31) And (Mid(PERIODO.Categoria, 1, 1) = "Q") And (PERIODO.IsMesFin) And (Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                mesFin = 1
            End If

            Dim precio_vacaciones_anual As Double

            Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ROWS() As DataRow

            Dim diasvacaciones As Integer
            Dim ROW As DataRow

            ROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If ROWS.Length > 0 Then
                ROW = ROWS(0)
                diasvacaciones = ROW("dias_vacaciones")
                precio_vacaciones_anual = ((diasvacaciones / 365) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + mesFin)) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS.Item("PVAC").Total = precio_vacaciones_anual
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISION PRIMA VACACIONES"

    ''' <summary>
    ''' Vacation premium is the vacation-day share times the daily salary, times porcentaje_prima as
    ''' a percentage, with no mesFin day. Example: 12 days, DNOM 15, salary 300 and 25% give ≈
    ''' 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ROWS() As DataRow

            Dim diasvacaciones As Integer
            Dim porcentaje_prima As Double
            Dim precio_prima As Double
            Dim ROW As DataRow

            ROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If ROWS.Length > 0 Then
                ROW = ROWS(0)
                diasvacaciones = ROW("dias_vacaciones")
                porcentaje_prima = ROW("porcentaje_prima")
                precio_prima = (diasvacaciones / 365) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
            End If

            CONCEPTOS.Item("PROPV").Total = precio_prima
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SAR A LA VACA"

    ''' <summary>
    ''' SAR is 2% of the integrated salary over period days plus mesFin minus DAUS days. Example:
    ''' salary 500, 15 days, mesFin 0 and DAUS 0 give 150.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim SAR As Double

            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            Dim mesFin As Integer = 0

            If (DiasMes = 31) And (Mid(PERIODO.Categoria, 1, 1) = "Q") And (PERIODO.IsMesFin) And (Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then
                mesFin = 1
            End If

            Dim iDiasAusentismo As Integer = CONCEPTOS.Item("DAUS").Total

            SAR = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mesFin - iDiasAusentismo) * 0.02
            CONCEPTOS.Item("SAR").Total = SAR

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "AYUDA PARA DEPORTES"
    ''' <summary>
    ''' Sets AYDE to 210 only for an active "SAB" worker in company "003", branch "043". In every
    ''' other case AYDE is left untouched rather than set to zero.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If TRABAJADOR.Activo Then
                If TRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                        CONCEPTOS.Item("AYDE").Total = 210
                    End If
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Suma de Percepciones"
    ''' <summary>
    ''' Sums perception totals. Concepts of type "P" with Totaliza go into PERC, and type "P"
    ''' concepts of class "AJUSTE" go into NOGR; one concept can add to both. Run it after every
    ''' perception is computed.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Both accumulators are reset first so a repeated run does not add onto the previous
            ' sums.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each CONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += CONCEPTO.Total
                End If
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
