' Computes per-worker payroll concepts for one period: days worked, seventh-day pay, absence and
' incapacity days, employer provisions for IMSS, INFONAVIT, SAR, year-end bonus and vacations, a
' fixed sports aid, and the totals of perceptions. None of the functions returns a value; each
' reads totals already stored in the shared concept collection and writes its own concept's Total
' (sometimes Cap1) back into it. Later formulas depend on earlier ones, because provisions read
' DAUS, DINCAP, DNOM, DPEND and DVIG, and c_PERC_PERCEPCIONES_ sums whatever totals exist when it
' runs. Errors are shown in a message box and swallowed, so the affected concept keeps whatever
' Total it already had.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_NOMINAS
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_DATA

Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO

#Region "FUNCIONES PARA CALCULO DE FORMULA"

    ''' <summary>
    ''' Days in force: the worker's worked days minus vacation, DIASC and DPXP days, unless a
    ''' captured value overrides it. Example: 15 worked days with DVAC 2, DIASC 1 and DPXP 0 gives
    ''' 12.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTrab As CLS_TRABAJADORc = Nothing

        Try

            mTrab = mTRABAJADOR
            Dim mPeriodoActual As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A manually captured DVIG wins: Cap1 is copied to Total and no calculation runs.
            If mCONCEPTO("DVIG").Capturado Then
                mCONCEPTO("DVIG").Total = mCONCEPTO("DVIG").Cap1
                Exit Function
            End If

            'Inicializar variables para el cálculo de días trabajados.
            Dim DiasIncapacidades As Double = 0
            Dim DiasNormales As Double = 0

            ' These concepts are read as already computed, so their formulas must have run before
            ' this one in the same period.
            DiasIncapacidades = _
            mCONCEPTO("DVAC").Total + _
            mCONCEPTO("DIASC").Total + _
            mCONCEPTO("DPXP").Total

            ' DiasNormales is used only by the quincenal override below and never enters the
            ' subtraction.
            DiasNormales = _
            mCONCEPTO("DIASF").Total + _
            mCONCEPTO("DIASO").Total + _
            mCONCEPTO("DIASP").Total + _
            mCONCEPTO("DIASR").Total + _
            mCONCEPTO("DIASS").Total

            mCONCEPTO("DVIG").Total = mTrab.DiasTrabajados - (DiasIncapacidades)

            ' With PagoVigencia set to NO, a period whose category starts with "Q" and whose
            ' normal-day concepts add up to more than the worked days pays the full worked days.
            ' Example: 15 worked days and DiasNormales 16 give DVIG 15, even if incapacities were
            ' subtracted above.
            If gPARAMS02.PagoVigencia = "NO" Then
                If Mid(mPeriodoActual.Categoria, 1, 1) = "Q" And _
                DiasNormales > mTrab.DiasTrabajados Then

                    mCONCEPTO("DVIG").Total = mTrab.DiasTrabajados

                End If
            End If

            ' Clamps the result so incapacities larger than the worked days never produce negative
            ' days.
            If mCONCEPTO("DVIG").Total < 0 Then mCONCEPTO("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay is one sixth of the days: Cap1 is based on DNOM and Total on DVIG. Example:
    ''' DVIG 12 gives SEPD 2, and DNOM 6 gives Cap1 1. The function also overwrites DAUS, so
    ''' whichever of this and c_DAUS_DiasAusentismos runs later decides the absence days the
    ''' provisions read.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTrab As CLS_TRABAJADORc = Nothing

        Try
            mTrab = mTRABAJADOR
            Dim mPeriodoActual As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim monto6ta As Object
            Dim DiasIncapacidades As Integer, DiasAusentismos As Integer
            Dim PagoDescanso As Integer = 0

            If gPARAMS02.PagoVigencia = "NO" Then monto6ta = mCONCEPTO("DNOM").Total / 6 Else : monto6ta = mCONCEPTO("DVIG").Total / 6

            'Cuando el pago por VIGENCIA es NO ,aplica la condición de 
            'Pago de séptimo en los Dias Descanso por incapacidades o ausentismos

            'Monto inicial de calculo del séptimo día sin solicitudes
            mCONCEPTO("SEPD").Cap1 = (mCONCEPTO("DNOM").Total / 6)
            mCONCEPTO("SEPD").Total = (mCONCEPTO("DVIG").Total / 6)

            ' Seven-day periods pay no separate seventh day, so both values are zeroed.
            If mPeriodoActual.Dias = 7 Then

                mCONCEPTO("SEPD").Cap1 = 0
                mCONCEPTO("SEPD").Total = 0

            End If

            'Actualizar dias de descanso que incluyen incapacidades y ausentismos.
            If gPARAMS02.PagoVigencia = "NO" Then

                ' Under PagoVigencia NO, DAUS becomes the sum of every absence-type day concept,
                ' incapacities (DINCAP) included. The IMSS provision relies on this when it splits
                ' DAUS into DINCAP plus the remaining days.
                mCONCEPTO("DAUS").Total = _
                mCONCEPTO("DIASF").Total + _
                mCONCEPTO("DINCAP").Total + _
                mCONCEPTO("DIASM").Total + _
                mCONCEPTO("DIAST").Total + _
                mCONCEPTO("DIASO").Total + _
                mCONCEPTO("DIASP").Total + _
                mCONCEPTO("DIASR").Total + _
                mCONCEPTO("DIASS").Total

            Else

                ' Under any other PagoVigencia value DAUS is set to a fixed 7.
                mCONCEPTO("DAUS").Total = 7

            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTrab.Clave.Trim & "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Absence days come from the worker record unless the concept was captured or has a nonzero
    ''' Cap1, in which case Cap1 is used as is.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Or does not short-circuit in VB, but both operands are simple property reads, so
            ' evaluating both is harmless.
            If mCONCEPTO("DAUS").Cap1 <> 0 Or mCONCEPTO("DAUS").Capturado Then
                mCONCEPTO("DAUS").Total = mCONCEPTO("DAUS").Cap1
                Exit Function
            End If

            mCONCEPTO("DAUS").Total = mTrab.DiasAusentismo

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts special-permission days as the number of absence rows of type PE dated inside the
    ''' period; each row counts as one day.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPeriodoActual As CLS_PERIODO = mPERIODO

            Dim dtAusentismos As System.Data.DataTable = mTrab.GetAusentismos
            Dim mfiltro As String
            Dim mResult() As System.Data.DataRow
            Dim Dias As Integer

            ' When the worker has no absence table, Dias keeps the Integer default of 0, so DPE
            ' becomes 0.
            If Not dtAusentismos Is Nothing Then
                ' DataTable.Select expressions take date literals between # signs, in
                ' month/day/year order, so both period limits are formatted as MM/dd/yyyy. Both
                ' bounds are inclusive.
                mfiltro = "(fecha_ausentismo>=#" & Format(mPeriodoActual.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                "(fecha_ausentismo<=#" & Format(mPeriodoActual.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                "(tipo_ausentismo IN ('PE'))"

                mResult = dtAusentismos.Select(mfiltro)
                Dias = mResult.Length

            End If

            mCONCEPTO("DPE").Total = Dias

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest days are copied straight from the worker record, with no captured-value override.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCONCEPTO("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same override rule as DAUS: a captured concept or a nonzero Cap1 replaces the worker's
    ''' incapacity days.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTO("DINCAP").Cap1 <> 0 Or mCONCEPTO("DINCAP").Capturado Then
                mCONCEPTO("DINCAP").Total = mCONCEPTO("DINCAP").Cap1
                Exit Function
            End If

            mCONCEPTO("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Employer IMSS provision for the period, built from the most recent rate row and the worker's
    ''' integrated salary. Each part is salary times days times a rate. PROIV and PROCV receive
    ''' their own parts, and PIMSP receives the sum.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mPeriodoActual As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim mResult() As DataRow
            Dim mRow As DataRow
            Dim Filtro As String
            Dim SMDF As Double
            Dim S3SMDF As Double
            Dim S25SMDF As Double

            Dim Cuota_fija As Double
            Dim Cuota_Excedente As Double
            Dim Prestaciones_dinero As Double
            Dim Gastos_medicos_pensionados As Double
            Dim Invalidez_vida As Double
            Dim Guarderias As Double 'SUBSIDIO PARA GUARDERIAS Y PRESTACIONES SOCIALES.
            Dim IVST As Double
            Dim Retiro As Double
            Dim CVP As Double
            Dim APINF As Double
            Dim Riesgo_trabajo As Double

            ' The base daily amount is the UMA when the PIMSP concept's AplicaUma is "SI", and the
            ' minimum wage otherwise. From it come the 3x limit for the excess quota and the 25x
            ' limit for the capped branches.
            SMDF = IIf(mCONCEPTO("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            S25SMDF = SMDF * 25 'SUELDO MAXIMO PARA CALCU
            S3SMDF = SMDF * 3

            Dim Dias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim avanzaPorMes As Integer = 0

            ' Keeps only rate rows dated up to now. Sorting them by FECHA descending makes
            ' mResult(0) the latest rate in force. With no rows, every rate stays 0, and so does
            ' every part computed from it.
            Filtro = "FECHA<='" & Now & "'"
            mResult = dbPORCIMSS.Select(Filtro, "FECHA DESC")

            If mResult.Length > 0 Then

                mRow = mResult(0)

                Cuota_fija = mRow("cfp")
                Cuota_Excedente = mRow("cpp")
                Prestaciones_dinero = mRow("pdp")
                Gastos_medicos_pensionados = mRow("crpp")
                Invalidez_vida = mRow("ivp")
                Guarderias = mRow("guard")
                IVST = mRow("ivst")
                ' Retiro, cvp and APINF may be null in the table; null is read as 0. The other
                ' columns are assigned directly.
                Retiro = IIf(Not IsDBNull(mRow("retiro")), mRow("retiro"), 0)

                CVP = IIf(Not IsDBNull(mRow("cvp")), mRow("cvp"), 0)
                APINF = IIf(Not IsDBNull(mRow("APINF")), mRow("APINF"), 0)

            End If



            ' DAUS includes incapacity days, so DiasaRestar holds the absences other than
            ' incapacities. The Integer conversion rounds fractional day totals. Example: DAUS 3
            ' and DINCAP 2 give 1.
            Dim DiasaRestar As Integer = mCONCEPTO("DAUS").Total - mCONCEPTO("DINCAP").Total
            Dim DiasIncapacidades As Integer = mCONCEPTO("DINCAP").Total

            ''Obtener el porcentaje de la prima de Riesgo de trabajo patronal.
            Filtro = "CLAVE_TRABAJADOR = '" & mTrabajador.Clave & "'"
            ' The risk premium percentage is looked up per worker, and only the first matching row
            ' is used. With no match, the risk part is 0.
            mResult = gdtREgPATRONALES.Select(Filtro)

            If mResult.Length > 0 Then

                mRow = mResult(0)

                Riesgo_trabajo = mRow("RIESGO_TRABAJO")

            Else

                Riesgo_trabajo = 0

            End If

            'Primero se calcula si el trabajador tiene incapacidades o pemisos sin goce.
            '"Dias" es el propio de la nomina en el mes....

            Cuota_fija = (SMDF * ((mPeriodoActual.Dias + avanzaPorMes) - DiasIncapacidades) * (Cuota_fija / 100))
            ' Cuota fija uses the base daily amount, but the excess quota applies only to the part
            ' of the integrated salary above three times that amount. Example: base 100,
            ' integrated salary 400, a 15-day period with 2 incapacity days gives
            ' (400-300)*13*rate/100. avanzaPorMes is 0, so each base is simply the period days
            ' less the subtracted days.
            If mTrabajador.SueldoIntegrado > S3SMDF Then Cuota_Excedente = ((mTrabajador.SueldoIntegrado - S3SMDF) * ((mPeriodoActual.Dias + avanzaPorMes) - DiasIncapacidades) * (Cuota_Excedente / 100)) Else : Cuota_Excedente = 0
            Prestaciones_dinero = (mTrabajador.SueldoIntegrado * ((mPeriodoActual.Dias + avanzaPorMes) - DiasIncapacidades) * (Prestaciones_dinero / 100))
            Gastos_medicos_pensionados = (mTrabajador.SueldoIntegrado * ((mPeriodoActual.Dias + avanzaPorMes) - DiasIncapacidades) * (Gastos_medicos_pensionados / 100))

            'agregar riesgo de trabajo.
            Riesgo_trabajo = (mTrabajador.SueldoIntegrado * ((mPeriodoActual.Dias + avanzaPorMes) - (DiasIncapacidades + DiasaRestar)) * (Riesgo_trabajo / 100))

            ' At or above 25 times the base amount, the base becomes that amount times the table's
            ' ivst value instead of the worker's integrated salary.
            If mTrabajador.SueldoIntegrado >= S25SMDF Then
                Invalidez_vida = (SMDF * IVST * (mPeriodoActual.Dias - (DiasIncapacidades + DiasaRestar)) * (Invalidez_vida / 100))
            Else
                Invalidez_vida = (mTrabajador.SueldoIntegrado * ((mPeriodoActual.Dias + avanzaPorMes) - (DiasIncapacidades + DiasaRestar)) * (Invalidez_vida / 100))
            End If

            Guarderias = (mTrabajador.SueldoIntegrado * ((mPeriodoActual.Dias + avanzaPorMes) - (DiasIncapacidades + DiasaRestar)) * (Guarderias / 100))

            If mTrabajador.SueldoIntegrado >= S25SMDF Then
                CVP = (SMDF * IVST * ((mPeriodoActual.Dias + avanzaPorMes) - (DiasIncapacidades + DiasaRestar)) * (CVP / 100))
                ' APINF uses the nominal plus pending days (DNOM + DPEND) as its base rather than
                ' the period days less absences.
                APINF = (SMDF * IVST * (mCONCEPTO("DNOM").Total + mCONCEPTO("DPEND").Total + avanzaPorMes) * (APINF / 100))
            Else
                CVP = (mTrabajador.SueldoIntegrado * ((mPeriodoActual.Dias + avanzaPorMes) - (DiasIncapacidades + DiasaRestar)) * (CVP / 100))
                APINF = (mTrabajador.SueldoIntegrado * (mCONCEPTO("DNOM").Total + mCONCEPTO("DPEND").Total + avanzaPorMes) * (APINF / 100))
            End If

            mCONCEPTO("PROIV").Total = Invalidez_vida
            mCONCEPTO("PROCV").Total = CVP
            ' The PIMSP total adds the fixed quota, excess, cash benefits, pensioner medical
            ' expenses, work risk, disability and life, childcare, and CVP parts.
            mCONCEPTO("PIMSP").Total = Cuota_fija + Cuota_Excedente + Prestaciones_dinero + Gastos_medicos_pensionados + Riesgo_trabajo + Invalidez_vida + Guarderias + CVP

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' INFONAVIT provision: 5% of the integrated salary times the period days, less DAUS, plus one
    ''' possible extra day.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPeriodoActual As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = DateTime.DaysInMonth(Year(mPeriodoActual.FechaInicial), Month(mPeriodoActual.FechaInicial))
            Dim AvanzarDias As Integer

            AvanzarDias = 0

            ' One extra day is added only when the month has 31 days, the period category starts
            ' with "Q", the period closes the month, the worker type starts with "C", and
            ' PagoConfianza is set. The same condition appears in the aguinaldo, vacation and SAR
            ' provisions.
            If Dias = 31 And Mid(mPeriodoActual.Categoria, 1, 1) = "Q" And mPeriodoActual.IsMesFin And Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AvanzarDias = 1
            End If


            Dim DiasaRestar As Integer = mCONCEPTO("DAUS").Total
            ' Example: integrated salary 500, 15 period days plus 1 extra day, and DAUS 2 give
            ' 500*14*0.05 = 350.
            mCONCEPTO("PINFP").Total = (mTrab.SueldoIntegrado *
            ((mPeriodoActual.Dias + AvanzarDias) - DiasaRestar)) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Year-end bonus provision: the bonus days for the worker type and seniority, prorated over
    ''' 365 days and applied to the paid days (DNOM + DPEND) at the daily salary.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mResult() As DataRow
            ' Completed years plus one: a worker hired late in one year and paid early in the
            ' next looks up seniority 1.
            Dim AnoSig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DiasAguinaldo As Integer
            Dim Monto_aguinaldo As Double

            ' Seniority is compared as text, so the table must hold antiguedad values that match
            ' the integer's string form. With no matching row, the provision is 0.
            mResult = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnoSig & "'")

            If mResult.Length > 0 Then

                DiasAguinaldo = mResult(0)("dias_aguinaldo")
                ' Example: 15 bonus days, 15 paid days and a daily salary of 365 give
                ' 15/365*15*365 = 225.
                Monto_aguinaldo = (DiasAguinaldo / 365) * (mCONCEPTO("DNOM").Total + mCONCEPTO("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If

            mCONCEPTO("PROAG").Total = Monto_aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same bonus proration as c_PROAG_PROVISION_AGUINALDO_, but it writes to AGUI and adds the
    ''' month-end extra day to the paid days.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPeriodoActual As CLS_PERIODO = mPERIODO

            Dim mResult() As DataRow
            Dim Dias As Integer = DateTime.DaysInMonth(Year(mPeriodoActual.FechaInicial), Month(mPeriodoActual.FechaInicial))
            Dim DiasAvanzar As Integer = 0
            Dim AnoSig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DiasAguinaldo As Integer
            Dim Monto_aguinaldo As Double

            If Dias = 31 And Mid(mPeriodoActual.Categoria, 1, 1) = "Q" And mPeriodoActual.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasAvanzar = 1
            End If

            mResult = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnoSig & "'")

            If mResult.Length > 0 Then

                DiasAguinaldo = mResult(0)("dias_aguinaldo")
                Monto_aguinaldo = (DiasAguinaldo / 365) * (mCONCEPTO("DNOM").Total + mCONCEPTO("DPEND").Total + DiasAvanzar) * mTRABAJADOR.SueldoDiario

            End If


            mCONCEPTO("AGUI").Total = Monto_aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation provision: the vacation days for the worker type and seniority, prorated over 365
    ''' and applied to the paid days plus the possible extra day at the daily salary.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPeriodoActual As CLS_PERIODO = mPERIODO

            Dim mResult() As DataRow
            Dim Dias As Integer = DateTime.DaysInMonth(Year(mPeriodoActual.FechaInicial), Month(mPeriodoActual.FechaInicial))
            Dim DiasAvanzar As Integer = 0
            Dim AnoSig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DiasVacaciones As Integer
            Dim Monto_Vacaciones As Double

            If Dias = 31 And Mid(mPeriodoActual.Categoria, 1, 1) = "Q" And mPeriodoActual.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasAvanzar = 1
            End If

            mResult = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnoSig & "'")

            If mResult.Length > 0 Then

                ' With no matching seniority row, the vacation amount stays 0 and PVAC is set to
                ' 0.
                DiasVacaciones = mResult(0)("dias_vacaciones")
                Monto_Vacaciones = (DiasVacaciones / 365) * (mCONCEPTO("DNOM").Total + mCONCEPTO("DPEND").Total + DiasAvanzar) * mTRABAJADOR.SueldoDiario

            End If

            mCONCEPTO("PVAC").Total = Monto_Vacaciones


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium provision: the prorated vacation amount, without the extra day, times the
    ''' premium percentage from the same seniority row.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mResult() As DataRow
            Dim AnoSig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DiasVacaciones As Integer
            Dim PorcentajeVacaciones As Double
            Dim Monto_Vacaciones As Double

            mResult = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnoSig & "'")

            If mResult.Length > 0 Then

                DiasVacaciones = mResult(0)("dias_vacaciones")
                PorcentajeVacaciones = mResult(0)("porcentaje_prima")
                ' Example: 12 vacation days, 15 paid days, a daily salary of 365 and a 25% premium
                ' give 12/365*15*365*0.25 = 45.
                Monto_Vacaciones = ((DiasVacaciones / 365) * (mCONCEPTO("DNOM").Total + mCONCEPTO("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (PorcentajeVacaciones / 100)

            End If

            mCONCEPTO("PROPV").Total = Monto_Vacaciones

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SAR provision: 2% of the integrated salary times the period days, less DAUS, plus the
    ''' month-end extra day under the shared condition.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPeriodoActual As CLS_PERIODO = mPERIODO


            Dim mResult() As DataRow
            Dim Dias As Integer = DateTime.DaysInMonth(Year(mPeriodoActual.FechaInicial), Month(mPeriodoActual.FechaInicial))
            Dim DiasAvanzar As Integer = 0
            Dim DiasaRestar As Integer
            Dim AnoSig As Integer
            Dim DiasVacaciones As Integer
            Dim Monto As Double

            If Dias = 31 And Mid(mPeriodoActual.Categoria, 1, 1) = "Q" And mPeriodoActual.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasAvanzar = 1
            End If

            DiasaRestar = mCONCEPTO("DAUS").Total
            ' Example: integrated salary 300, 15 days plus 1 extra day, and DAUS 1 give
            ' 300*15*0.02 = 90.
            Monto = (mTRABAJADOR.SueldoIntegrado * ((mPeriodoActual.Dias + DiasAvanzar) - DiasaRestar)) * 0.02

            mCONCEPTO("SAR").Total = Monto

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets a fixed sports aid of 210 only for active "SAB" workers of company 003 and branch 043.
    ''' For anyone else, AYDE's Total is left untouched rather than reset.
    ''' </summary>
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim Monto As Double

            If mTRAB.Activo Then

                If mTRAB.TipoTrabajador.Trim = "SAB" Then

                    If mTRAB.ClaveCompania.Trim = "003" And mTRAB.ClaveSucursal.Trim = "043" Then

                        mCONCEPTO("AYDE").Total = 210

                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds two totals from the whole collection: PERC adds every perception ("P") marked
    ''' Totaliza, and NOGR adds every perception whose class is AJUSTE. A concept that meets both
    ''' conditions is counted in both.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            ' Both totals are zeroed first so repeated runs in the same period do not accumulate.
            ' This means the result reflects only the concept totals present when this runs.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCONCEPTO In mCONCEPTOS

                'TOTALIZA PERCEPCIONES
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then mCONCEPTOS("PERC").Total += mCONCEPTO.Total

                'TOTALIZAR LAS PERCEPCIONES NO SUJETAS A DESCUENTOS.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
            Next


        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try

    End Function

#End Region


End Class
