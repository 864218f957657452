' Computes per-worker payroll concepts for one pay period: day counts, employer provisions and the
' perception and deduction totals. Each method reads the worker, the period, global parameters in
' gPARAMS02 and lookup tables such as dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. Results
' are written into the Total (and sometimes Cap1) of entries in the shared concept collection,
' keyed by strings such as "DNOM", "DAUS" or "DINCAP"; no method assigns a return value. Order
' matters: the day concepts (DAUS, DINCAP) must be filled before the provisions that subtract
' them, and PERC and DEDU must run after every concept they sum. Each method catches its own
' exceptions and shows a message box instead of propagating them.
Imports System.Data.OleDb

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills SEPD from day totals divided by 6: Cap1 comes from DNOM and Total from DVIG. For
    ''' example, DVIG Total 12 gives SEPD Total 2. Both are forced to 0 when the period has exactly
    ''' 7 days. The method also writes DAUS Total, which c_PIMSP_PROVISION_IMSS_,
    ''' c_PINFP_PROVISION_INFONAVIT_ and c_SAR_PROVISION_SAR_ later subtract as absence days. A
    ''' later call to c_DAUS_DiasAusentismos overwrites that DAUS Total.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/////// EMPTY STATEMENTS /////////////////////////////
        ' mTRABAJADOR.Clave                   0 IS EMPTY STATEMENT
        ' mPERIODO.Clave                      0 IS EMPTY STATEMENT
        ' mTRABAJADOR.Clave                   0 IS EMPTY STATEMENT
        ' mPERIODO.Dias                       0 IS EMPTY STATEMENT
        ' mCONCEPTOS.Clave                    0 IS EMPTY STATEMENT
        '/////// EMPTY STATEMENTS /////////////////////////////
        Dim mvarTRABAJADOR As CLS_TRABAJADORc
        Dim mvarPERIODO As CLS_PERIODO
        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        'LO EMPIEZO A USAR CUANDO PRENDAN EL PARAMETRO DE PAGO EN VIGENCIA PARA LAS INCIDENCIAS 
        '12.12.2023

        Dim mvarValor As Object

        Dim mvarContador As Integer = 0
        Try
            mvarTRABAJADOR = mTRABAJADOR
            mvarPERIODO = mPERIODO
            mvarCONCEPTOS = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                mvarValor = mvarCONCEPTOS.Item("DNOM").Total / 6
            Else
                mvarValor = mvarCONCEPTOS.Item("DVIG").Total / 6
            End If
            mvarCONCEPTOS.Item("SEPD").Cap1 = mvarCONCEPTOS.Item("DNOM").Total / 6
            mvarCONCEPTOS.Item("SEPD").Total = mvarCONCEPTOS.Item("DVIG").Total / 6

            ' Only an exact 7-day period zeroes SEPD; periods of any other length keep the
            ' quotient computed above.
            If mvarPERIODO.Dias = 7 Then
                mvarCONCEPTOS.Item("SEPD").Cap1 = 0
                mvarCONCEPTOS.Item("SEPD").Total = 0
            End If
            ' With PagoVigencia "NO", DAUS becomes the sum of eight day concepts (DIASF, DINCAP,
            ' DIASM, DIAST, DIASO, DIASP, DIASR, DIASS). With any other value it is the fixed 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                mvarCONCEPTOS.Item("DAUS").Total = mvarCONCEPTOS.Item("DIASF").Total + mvarCONCEPTOS.Item("DINCAP").Total + mvarCONCEPTOS.Item("DIASM").Total + mvarCONCEPTOS.Item("DIAST").Total + mvarCONCEPTOS.Item("DIASO").Total + mvarCONCEPTOS.Item("DIASP").Total + mvarCONCEPTOS.Item("DIASR").Total + mvarCONCEPTOS.Item("DIASS").Total
            Else
                mvarCONCEPTOS.Item("DAUS").Total = 7
            End If
        Catch ex As Exception
            ' The message carries the trimmed worker key so a failure can be traced to one worker
            ' in a batch run.
            MessageBox.Show("c_SEPD_SeptimoDia (" & CStr(mvarTRABAJADOR.Clave.Trim) & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured value wins. If DAUS Cap1 is non-zero, or the Capturado flag is set, Total takes
    ''' Cap1. A flagged capture of 0 therefore yields 0 rather than falling back. Otherwise Total
    ''' takes the worker's DiasAusentismo. Whichever of this method and c_SEPD_SeptimoDia runs last
    ''' decides DAUS.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '///////////      PONERLA EN CANT1;1       /////////
        ' mPERIODO.Categoria                      0 IS EMPTY STATEMENT
        ' mTRABAJADOR.FechaIngreso                0 IS EMPTY STATEMENT
        ' mTRABAJADOR.CategoriaAnterior           0 IS EMPTY STATEMENT
        ' mTRABAJADOR.TipoNomina                  0 IS EMPTY STATEMENT
        ' mTRABAJADOR.Incapacidades               0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////

        Try
            Dim mvarTRABAJADOR As CLS_TRABAJADORc
            Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            '/////////////////////////////////////////

            '/////////////////////////////////////////
            mvarTRABAJADOR = mTRABAJADOR
            '/////////////////////////////////////////
            mvarCONCEPTOS = mCONCEPTOS
            ' The Or evaluates both operands, so Cap1 and Capturado are both read even when the
            ' first test is already true.
            If mvarCONCEPTOS.Item("DAUS").Cap1 <> 0 Or mvarCONCEPTOS.Item("DAUS").Capturado = True Then
                mvarCONCEPTOS.Item("DAUS").Total = mvarCONCEPTOS.Item("DAUS").Cap1
            Else
                mvarCONCEPTOS.Item("DAUS").Total = mvarTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows whose type is 'PE' and whose date falls inside the period,
    ''' with both ends inclusive. The count goes into DPE Total. When GetAusentismos returns
    ''' Nothing, lDIAS_PE keeps its default 0, so DPE is reset to 0 rather than left untouched.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mvarTRABAJADOR As CLS_TRABAJADORc
            Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mvarPERIODO As CLS_PERIODO
            Dim mvarDATATABLE As DataTable
            Dim mvarROW() As DataRow
            Dim mvarWHERE As String
            Dim lDIAS_PE As Integer
            '///////////////////////////////////////////////////////////////////////////
            mvarTRABAJADOR = mTRABAJADOR
            '///////////////////////////////////////////////////////////////////////////
            mvarCONCEPTOS = mCONCEPTOS
            '///////////////////////////////////////////////////////////////////////////
            mvarPERIODO = mPERIODO
            mvarDATATABLE = mvarTRABAJADOR.GetAusentismos
            If Not mvarDATATABLE Is Nothing Then
                ' The DataTable.Select filter wraps dates in # literals as DataColumn expressions
                ' require. FechaInicial and FechaFinal both bound the range, so an absence on the
                ' last day of the period counts.
                mvarWHERE = "(fecha_ausentismo>=#" & Format(mvarPERIODO.FechaInicial, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(mvarPERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & " AND (" & "tipo_ausentismo IN ('PE'))"
                mvarROW = mvarDATATABLE.Select(mvarWHERE)
                ' The result is a row count, not a sum of days. Two 'PE' rows on the same date
                ' count as 2, and a period with three 'PE' rows gives DPE Total 3.
                lDIAS_PE = mvarROW.Length
            End If
            mvarCONCEPTOS.Item("DPE").Total = lDIAS_PE

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso straight into DDESC Total. Unlike DAUS and DINCAP, there is
    ''' no Cap1 or Capturado override here, so a captured value is always replaced.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.DiasTrabajados        0 IS EMPTY STATEMENT
        ' mPERIODO.FechaPago                0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////

        Try

            '/////////////////////////////////////////
            Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            '/////////////////////////////////////////

            '/////////////////////////////////////////
            mvarCONCEPTOS = mCONCEPTOS
            '/////////////////////////////////////////
            mvarCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same capture-first rule as c_DAUS_DiasAusentismos. A non-zero Cap1 or a set
    ''' Capturado flag makes DINCAP Total equal Cap1; otherwise Total takes the worker's
    ''' DiasIncapacidad. c_PIMSP_PROVISION_IMSS_ reads this total, so this method must run before
    ''' it.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.DiasIncapacidad                   0 IS EMPTY STATEMENT
        ' mPERIODO.Categoria                            0 IS EMPTY STATEMENT
        ' mTRABAJADOR.TipoNomina                        0 IS EMPTY STATEMENT
        ' mTRABAJADOR.CategoriaAnterior                 0 IS EMPTY STATEMENT
        ' mTRABAJADOR.Incapacidades                     0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////
        Try


            '/////////////////////////////////////////
            Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            '/////////////////////////////////////////

            '/////////////////////////////////////////
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or mvarCONCEPTOS.Item("DINCAP").Capturado = True Then
                mvarCONCEPTOS.Item("DINCAP").Total = mvarCONCEPTOS.Item("DINCAP").Cap1

            Else
                mvarCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the PIMSP total as the sum of eight components. Each component is a daily base times
    ''' a count of days times a percentage rate. The rates come from the newest dbPORCIMSS row and
    ''' the work-risk rate from gdtREgPATRONALES. Two component values are also published on their
    ''' own: the one from the ivp rate goes to PROIV, and the one from the cvp rate goes to PROCV.
    ''' DAUS and DINCAP Totals must already be set when this runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mvarPERIODO As CLS_PERIODO
        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mvarTRABAJADOR As CLS_TRABAJADORc
        Dim mvarDataRow() As DataRow
        Dim mvarDataRow1 As DataRow
        Dim mvarDAYINMONTH As Integer
        Dim mvarOFFSET As Integer

        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.Clave                 0 IS EMPTY STATEMENT
        ' mTRABAJADOR.CategoriaAnterior     0 IS EMPTY STATEMENT
        ' mTRABAJADOR.TipoNomina            0 IS EMPTY STATEMENT
        ' mTRABAJADOR.SueldoDiario          0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////

        Dim lmvarUMA As Double
        Dim lmvarEXC_PE As Double
        Dim lmvarEXC_OB As Double
        Dim lmvarPE_ As Double
        Dim lmvarCPP As Double
        Dim lmvarPDP As Double
        Dim lmvarCRPP As Double
        Dim lmvarRT_VALOR As Double
        Dim lmvarIVP As Double
        Dim lmvarGuard As Double
        Dim lmvarIVST As Double
        Dim lmvarIMB As Double
        Dim mvarDiasAusentismo As Integer
        Dim mvarDIAS_PAGODO_CORRESPONDEN As Integer
        Dim lmvarRIESGO_TRABAJO As Double

        Dim lmvarCAS_PRESTACIONES_ As Double
        Dim lmvarPRESTACIONES_ECO As Double
        Dim lmvarOTROS_APORTES_PATRONALES As Double
        Dim lmvarMES_CONTADOR_BIMESTRE As Double


        Try

            '///////////////////////////////////////////////////////////////////////////
            mvarPERIODO = mPERIODO
            '///////////////////////////////////////////////////////////////////////////
            mvarCONCEPTOS = mCONCEPTOS
            '////////////////////////////////////////////////////////////////////////////
            mvarTRABAJADOR = mTRABAJADOR
            '///////////////////////////////////////////////////////////////////////////
            lmvarUMA = IIf(mvarCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Two salary thresholds, at 25 and 3 times the daily base chosen just above. The base
            ' is UMA_Diario when the concept's AplicaUma is "SI", and SalarioMinimoDf otherwise.
            ' The first threshold caps the base used at 251 and 257; the second is the floor for
            ' the excess at 243.
            lmvarEXC_PE = (lmvarUMA * 25)
            lmvarEXC_OB = (lmvarUMA * 3)
            mvarDAYINMONTH = DateTime.DaysInMonth(Year(mvarPERIODO.FechaInicial), Month(mvarPERIODO.FechaInicial))
            ' The offset is fixed at 0 in this method, so every "+ mvarOFFSET" term below adds
            ' nothing.
            mvarOFFSET = 0
            '/////////////////// PORCENTAJES DEL IMSS /////////////////////////
            mvarDataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            ' The filter keeps rate rows dated on or before the current clock time, sorted newest
            ' first, and row 0 is taken. The choice depends on Now, not on the period dates. When
            ' no row matches, every rate variable stays 0 and all rate-based components come out
            ' 0.
            If mvarDataRow.Length > 0 Then
                mvarDataRow1 = mvarDataRow(0)
                ' The rate variables hold percentages as whole numbers, later divided by 100.
                ' lmvarPE_, lmvarCPP, lmvarPDP, lmvarCRPP and lmvarIVP are reused: each holds its
                ' rate first and is then overwritten with its computed amount.
                lmvarPE_ = CDbl(mvarDataRow1("cfp"))
                lmvarCPP = CDbl(mvarDataRow1("cpp"))
                lmvarPDP = CDbl(mvarDataRow1("pdp"))
                lmvarCRPP = CDbl(mvarDataRow1("crpp"))
                lmvarIVP = CDbl(mvarDataRow1("ivp"))
                lmvarGuard = CDbl(mvarDataRow1("guard"))
                lmvarIVST = CDbl(mvarDataRow1("ivst"))
                ' DBNull in the retiro, cvp and APINF columns is turned into 0 so that CDbl does
                ' not fail on an empty column.
                lmvarRT_VALOR = CDbl(IIf(IsDBNull(mvarDataRow1("retiro")) = False, mvarDataRow1("retiro"), 0))
                lmvarMES_CONTADOR_BIMESTRE = CDbl(IIf(IsDBNull(mvarDataRow1("cvp")) = False, mvarDataRow1("cvp"), 0))
                lmvarOTROS_APORTES_PATRONALES = CDbl(IIf(IsDBNull(mvarDataRow1("APINF")) = False, mvarDataRow1("APINF"), 0))
                '-----------NUEVOS CAMPOS -------------
            End If

            ' DINCAP becomes mvarDiasAusentismo and DAUS − DINCAP becomes
            ' mvarDIAS_PAGODO_CORRESPONDEN, so their sum is the DAUS Total again. Example: DAUS 3
            ' and DINCAP 1 give 1 and 2. Components at 242–249 subtract only incapacity days,
            ' while those from 250 on subtract all DAUS days.
            mvarDIAS_PAGODO_CORRESPONDEN = mvarCONCEPTOS.Item("DAUS").Total - mvarCONCEPTOS.Item("DINCAP").Total
            mvarDiasAusentismo = mvarCONCEPTOS.Item("DINCAP").Total
            'valor de pagos endidad
            mvarDataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            'obtine informacion de la tabla si un trabajador esta en sueldos integrado
            If mvarDataRow.Length > 0 Then
                '///////////////////////////////////////////////////////////////////////////
                mvarDataRow1 = mvarDataRow(0)
                '///////////////////////////////////////////////////////////////////////////
                lmvarRIESGO_TRABAJO = CDbl(mvarDataRow1("RIESGO_TRABAJO"))
            Else
                ' A worker with no row in gdtREgPATRONALES gets a risk rate of 0, so the component
                ' at 250 is 0.
                lmvarRIESGO_TRABAJO = 0
            End If

            ' Based on the chosen daily base, not the salary. Example: base 100, Dias 15, DINCAP 1
            ' and a cfp rate of 20 give 100 × 14 × 0.20 = 280.
            lmvarPE_ = lmvarUMA * (mvarPERIODO.Dias + mvarOFFSET - mvarDiasAusentismo) * (lmvarPE_ / 100)
            ' Only the part of SueldoIntegrado above 3 × base is charged, and only when it is
            ' strictly greater. Example: salary 500, base 100, Dias 15, no incapacity and a cpp
            ' rate of 1 give (500 − 300) × 15 × 0.01 = 30. A salary exactly equal to the threshold
            ' gives 0.
            If mTRABAJADOR.SueldoIntegrado > lmvarEXC_OB Then
                lmvarCPP = (mTRABAJADOR.SueldoIntegrado - lmvarEXC_OB) * (mvarPERIODO.Dias + mvarOFFSET - mvarDiasAusentismo) * (lmvarCPP / 100)
            Else
                lmvarCPP = 0
            End If
            lmvarPDP = (mTRABAJADOR.SueldoIntegrado) * (mvarPERIODO.Dias + mvarOFFSET - mvarDiasAusentismo) * (lmvarPDP / 100)
            lmvarCRPP = (mTRABAJADOR.SueldoIntegrado) * (mvarPERIODO.Dias + mvarOFFSET - mvarDiasAusentismo) * (lmvarCRPP / 100)
            ' Days here are Dias minus the whole DAUS Total, as traced at 228, and the rate is the
            ' worker's RIESGO_TRABAJO percentage.
            lmvarRT_VALOR = (mTRABAJADOR.SueldoIntegrado) * (mvarPERIODO.Dias + mvarOFFSET - (mvarDiasAusentismo + mvarDIAS_PAGODO_CORRESPONDEN)) * (lmvarRIESGO_TRABAJO / 100)
            ' At or above 25 × base, the daily amount is the base times the IVST multiplier
            ' instead of SueldoIntegrado. Example: base 100 and IVST 25 give 2500 per day whatever
            ' the actual salary. Below the threshold, the salary itself is used.
            If mTRABAJADOR.SueldoIntegrado >= lmvarEXC_PE Then
                lmvarIVP = (lmvarUMA * lmvarIVST) * (mvarPERIODO.Dias - (mvarDiasAusentismo + mvarDIAS_PAGODO_CORRESPONDEN)) * (lmvarIVP / 100)
            Else
                lmvarIVP = (mTRABAJADOR.SueldoIntegrado) * (mvarPERIODO.Dias + mvarOFFSET - (mvarDiasAusentismo + mvarDIAS_PAGODO_CORRESPONDEN)) * (lmvarIVP / 100)
            End If
            ' Uses the guard rate on the full SueldoIntegrado with no cap, over Dias minus DAUS.
            lmvarIMB = mTRABAJADOR.SueldoIntegrado * (mvarPERIODO.Dias + mvarOFFSET - (mvarDiasAusentismo + mvarDIAS_PAGODO_CORRESPONDEN)) * (lmvarGuard / 100)
            ' Applies the same cap test as at 251, here with the cvp rate. The capped base is UMA
            ' × IVST, and below the threshold the full salary is used.
            If mTRABAJADOR.SueldoIntegrado >= lmvarEXC_PE Then
                lmvarCAS_PRESTACIONES_ = lmvarUMA * lmvarIVST * (mvarPERIODO.Dias + mvarOFFSET - (mvarDiasAusentismo + mvarDIAS_PAGODO_CORRESPONDEN)) * (lmvarMES_CONTADOR_BIMESTRE / 100)
                lmvarPRESTACIONES_ECO = lmvarUMA * lmvarIVST * (mvarCONCEPTOS.Item("DNOM").Total + mvarCONCEPTOS.Item("DPEND").Total + mvarOFFSET) * (lmvarOTROS_APORTES_PATRONALES / 100)
            Else
                lmvarCAS_PRESTACIONES_ = mTRABAJADOR.SueldoIntegrado * (mvarPERIODO.Dias + mvarOFFSET - (mvarDiasAusentismo + mvarDIAS_PAGODO_CORRESPONDEN)) * (lmvarMES_CONTADOR_BIMESTRE / 100)
                lmvarPRESTACIONES_ECO = mTRABAJADOR.SueldoIntegrado * (mvarCONCEPTOS.Item("DNOM").Total + mvarCONCEPTOS.Item("DPEND").Total + mvarOFFSET) * (lmvarOTROS_APORTES_PATRONALES / 100)
            End If

            ' PROIV and PROCV receive two components on their own; PIMSP Total is the sum of all
            ' eight components computed above.
            mvarCONCEPTOS.Item("PROIV").Total = lmvarIVP
            mvarCONCEPTOS.Item("PROCV").Total = lmvarCAS_PRESTACIONES_
            mvarCONCEPTOS.Item("PIMSP").Total = lmvarPE_ + lmvarCPP + lmvarPDP + lmvarCRPP + lmvarRT_VALOR + lmvarIVP + lmvarIMB + lmvarCAS_PRESTACIONES_


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PINFP Total to SueldoIntegrado × (Dias + offset − DAUS) × 0.05. Example: salary 400,
    ''' Dias 15, offset 1 and DAUS 0 give 400 × 16 × 0.05 = 320. DAUS must be final before this
    ''' runs.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.Clave                 0 IS EMPTY STATEMENT
        ' mTRABAJADOR.CategoriaAnterior     0 IS EMPTY STATEMENT
        ' mTRABAJADOR.TipoNomina            0 IS EMPTY STATEMENT
        ' mTRABAJADOR.SueldoDiario          0 IS EMPTY STATEMENT
        ' mPERIODO.Categoria                0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////
        Dim mvarPERIODO As CLS_PERIODO
        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mvarDAYINMONTH As Integer
        Dim mvarOFFSET As Integer
        Dim mvarDiasAusentismo As Integer
        Dim mvarTRABAJADOR As CLS_TRABAJADORc
        Try
            mvarTRABAJADOR = mTRABAJADOR
            '////////////////////////////////////////////////////////////////////////////
            mvarCONCEPTOS = mCONCEPTOS
            '///////////////////////////////////////////////////////////////////////////
            mvarPERIODO = mPERIODO
            mvarDAYINMONTH = DateTime.DaysInMonth(Year(mvarPERIODO.FechaInicial), Month(mvarPERIODO.FechaInicial))
            mvarOFFSET = 0
            ' The extra day applies only when all of these hold: the month of FechaInicial has 31
            ' days, Categoria starts with "Q", IsMesFin is true, the trimmed TipoTrabajador starts
            ' with "C" and PagoConfianza is True. VB's And evaluates every operand, so
            ' TipoTrabajador is trimmed even when an earlier test is already false.
            If mvarDAYINMONTH = 31 And Mid(mvarPERIODO.Categoria, 1, 1) = "Q" And mvarPERIODO.IsMesFin And Mid(mvarTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mvarOFFSET = 1
            End If
            mvarDiasAusentismo = mvarCONCEPTOS.Item("DAUS").Total
            mvarCONCEPTOS.Item("PINFP").Total = mvarTRABAJADOR.SueldoIntegrado * ((mvarPERIODO.Dias + mvarOFFSET) - mvarDiasAusentismo) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates aguinaldo days for the period as dias_aguinaldo / 365 × (DNOM + DPEND) ×
    ''' SueldoDiario, with no offset day. Example: 15 days, DNOM 15, DPEND 0 and SueldoDiario 365
    ''' give 15 / 365 × 15 × 365 = 225. When no table row matches, lmvarPROAG keeps 0 and PROAG
    ''' Total is reset to 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.Clave                 0 IS EMPTY STATEMENT
        ' mTRABAJADOR.CategoriaAnterior     0 IS EMPTY STATEMENT
        ' mTRABAJADOR.TipoNomina            0 IS EMPTY STATEMENT
        ' mTRABAJADOR.SueldoDiario          0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////
        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mvarDataRow() As DataRow
        Dim mvarAÑO As Integer
        Dim lmvarDIAS_AGUI As Integer
        Dim lmvarPROAG As Double

        Try
            mvarCONCEPTOS = mCONCEPTOS
            ' Completed years plus 1. A December hire with a period ending the next January gets
            ' row year 1.
            mvarAÑO = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Matches both the trimmed worker type and the seniority year. The year is compared as
            ' a quoted string, so the table's antiguedad values must match its text form.
            mvarDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mvarAÑO & "'")
            If mvarDataRow.Length > 0 Then
                lmvarDIAS_AGUI = mvarDataRow(0).Item("dias_aguinaldo")
                lmvarPROAG = (lmvarDIAS_AGUI / 365) * (mvarCONCEPTOS.Item("DNOM").Total + mvarCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mvarCONCEPTOS.Item("PROAG").Total = lmvarPROAG

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same lookup and proration as c_PROAG_PROVISION_AGUINALDO_, but adds the 31-day
    ''' offset to the day count and writes AGUI instead. With offset 1, the example of 225 from
    ''' c_PROAG_PROVISION_AGUINALDO_ becomes 15 / 365 × 16 × 365 = 240. A missing table row leaves
    ''' AGUI Total at 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.Clave                 0 IS EMPTY STATEMENT
        ' mTRABAJADOR.CategoriaAnterior     0 IS EMPTY STATEMENT
        ' mTRABAJADOR.TipoNomina            0 IS EMPTY STATEMENT
        ' mTRABAJADOR.SueldoDiario          0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////
        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mvarTRABAJADOR As CLS_TRABAJADORc
        Dim mvarPERIODO As CLS_PERIODO
        Dim mvarDataRow() As DataRow
        Dim lmvarDIAS_AGUI As Integer
        Dim lmvarAGUI As Double
        Dim mvarDAYINMONTH As Integer
        Dim mvarOFFSET As Integer
        Dim mvarAÑO As Integer
        Try
            '///////////////////////////////////////////////////////////////////////////
            mvarCONCEPTOS = mCONCEPTOS
            '////////////////////////////////////////////////////////////////////////////
            mvarTRABAJADOR = mTRABAJADOR
            ' //////////////////////////////////////////////////////////////////////////
            mvarPERIODO = mPERIODO
            mvarDAYINMONTH = DateTime.DaysInMonth(Year(mvarPERIODO.FechaInicial), Month(mvarPERIODO.FechaInicial))
            ' PARA LA NOMINA SEMANAL DEBE DE SER 7
            mvarOFFSET = 0
            ' Same five-part offset rule as at 297: a 31-day month, a "Q" category, month end, a
            ' "C" worker type and PagoConfianza all set.
            If mvarDAYINMONTH = 31 And Mid(mvarPERIODO.Categoria, 1, 1) = "Q" And mvarPERIODO.IsMesFin And Mid(mvarTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mvarOFFSET = 1
            End If
            '//////////////////////////////////////////////////////////////////////////////////////
            ' VALIDANDO DEL PERIODO DE CALCULO EL AÑO DE DIAS CONSTITUCIONALES ADICIONANDO 1 A LA FECHA FINAL DEL PERIODO YA QUE EMPIEZA EN 0
            mvarAÑO = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mvarDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & (mvarAÑO) & "'")
            If mvarDataRow.Length > 0 Then
                lmvarDIAS_AGUI = mvarDataRow(0).Item("dias_aguinaldo")
                lmvarAGUI = (lmvarDIAS_AGUI / 365) * (mvarCONCEPTOS.Item("DNOM").Total + mvarCONCEPTOS.Item("DPEND").Total + mvarOFFSET) * mTRABAJADOR.SueldoDiario
            End If
            mvarCONCEPTOS.Item("AGUI").Total = lmvarAGUI

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prorates vacation days as dias_vacaciones / 365 × (DNOM + DPEND + offset) × SueldoDiario
    ''' into PVAC. It uses the same seniority-year row and the same 31-day offset as
    ''' c_AGUI_PROVISION_AGUINALDO_. With no matching row, PVAC Total is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.TipoTrabajador        0 IS EMPTY STATEMENT
        ' mTRABAJADOR.SueldoDiario          0 IS EMPTY STATEMENT
        ' mPERIODO.FechaInicial             0 IS EMPTY STATEMENT
        ' mTRABAJADOR.FechaIngreso          0 IS EMPTY STATEMENT
        ' mPERIODO.FechaFinal               0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mvarTRABAJADOR As CLS_TRABAJADORc
        Dim mvarPERIODO As CLS_PERIODO
        Dim mvarDataRow() As DataRow
        Dim lmvarDIAS_VACACIONES As Integer
        Dim lmvarVAC As Double
        Dim mvarDAYINMONTH As Integer
        Dim mvarOFFSET As Integer
        Dim mvarAÑO As Integer

        Try
            mvarCONCEPTOS = mCONCEPTOS
            mvarTRABAJADOR = mTRABAJADOR
            mvarPERIODO = mPERIODO
            mvarDAYINMONTH = DateTime.DaysInMonth(Year(mvarPERIODO.FechaInicial), Month(mvarPERIODO.FechaInicial))
            mvarOFFSET = 0
            If mvarDAYINMONTH = 31 And Mid(mvarPERIODO.Categoria, 1, 1) = "Q" And mvarPERIODO.IsMesFin And Mid(mvarTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mvarOFFSET = 1
            End If

            '//////////////////////////////////////////////////////////////////////////////////////
            mvarAÑO = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mvarDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & (mvarAÑO) & "'")
            If mvarDataRow.Length > 0 Then
                lmvarDIAS_VACACIONES = mvarDataRow(0).Item("dias_vacaciones")
                lmvarVAC = (lmvarDIAS_VACACIONES / 365) * (mvarCONCEPTOS.Item("DNOM").Total + mvarCONCEPTOS.Item("DPEND").Total + mvarOFFSET) * mTRABAJADOR.SueldoDiario
            End If
            mvarCONCEPTOS.Item("PVAC").Total = lmvarVAC

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the row's porcentaje_prima to the prorated vacation amount, with no offset day.
    ''' Example: 12 vacation days, DNOM 15, SueldoDiario 365 and a prima of 25 give 12 / 365 × 15 ×
    ''' 365 × 0.25 = 45. With no matching row, PROPV Total is set to 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.Clave                 0 IS EMPTY STATEMENT
        ' mTRABAJADOR.CategoriaAnterior     0 IS EMPTY STATEMENT
        ' mTRABAJADOR.TipoNomina            0 IS EMPTY STATEMENT
        ' mTRABAJADOR.SueldoDiario          0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////
        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mvarDataRow() As DataRow
        Dim mvarAÑO As Integer
        Dim lmvarFONACOT As Double
        Dim lmvarDIAS_VACACIONES As Integer
        Dim lmvarPROPV As Double

        Try
            mvarCONCEPTOS = mCONCEPTOS
            '/////////////////////////////////////////////////////////////////////////////
            mvarAÑO = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mvarDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & (mvarAÑO) & "'")
            If mvarDataRow.Length > 0 Then
                lmvarDIAS_VACACIONES = mvarDataRow(0).Item("dias_vacaciones")
                ' lmvarFONACOT holds the porcentaje_prima column as a whole-number percentage,
                ' divided by 100 on the next line.
                lmvarFONACOT = mvarDataRow(0).Item("porcentaje_prima")
                lmvarPROPV = (lmvarDIAS_VACACIONES / 365) * (mvarCONCEPTOS.Item("DNOM").Total + mvarCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (lmvarFONACOT / 100)
            End If
            mvarCONCEPTOS.Item("PROPV").Total = lmvarPROPV


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets SAR Total to SueldoIntegrado × (Dias + offset − DAUS) × 0.02, using the same offset
    ''' rule as the other provisions. Example: salary 400, Dias 15, no offset and DAUS 0 give 400 ×
    ''' 15 × 0.02 = 120.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.Clave            0 IS EMPTY STATEMENT
        ' mTRABAJADOR.SueldoDiario     0 IS EMPTY STATEMENT
        ' mPERIODO.Dias                0 IS EMPTY STATEMENT
        '///////////      PONERLA EN CANT1;1       /////////
        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mvarTRABAJADOR As CLS_TRABAJADORc
        Dim mvarPERIODO As CLS_PERIODO
        Dim lmvarSAR As Double
        Dim mvarDAYINMONTH As Integer
        Dim mvarOFFSET As Integer
        Dim mvarDiasAusentismo As Integer
        Try
            mvarCONCEPTOS = mCONCEPTOS
            '////////////////////////////////////////////////////////////////////////////
            mvarTRABAJADOR = mTRABAJADOR
            '///////////////////////////////////////////////////////////////////////////
            mvarPERIODO = mPERIODO
            mvarDAYINMONTH = DateTime.DaysInMonth(Year(mvarPERIODO.FechaInicial), Month(mvarPERIODO.FechaInicial))
            mvarOFFSET = 0
            If mvarDAYINMONTH = 31 And Mid(mvarPERIODO.Categoria, 1, 1) = "Q" And mvarPERIODO.IsMesFin And Mid(mvarTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mvarOFFSET = 1
            End If
            mvarDiasAusentismo = mvarCONCEPTOS.Item("DAUS").Total
            lmvarSAR = mTRABAJADOR.SueldoIntegrado * (mvarPERIODO.Dias + mvarOFFSET - mvarDiasAusentismo) * 0.02
            mvarCONCEPTOS.Item("SAR").Total = lmvarSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE Total to 210 only for an active worker of trimmed type "SAB" in company "003" and
    ''' branch "043". The nested Ifs stop at the first failing test. In every other case AYDE Total
    ''' is not touched, so any value it already held stays.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' mvarConcepto.Nombre               OK
        ' mvarConcepto.Tipo                 OK
        ' mTRABAJADOR.Clave                 OK
        ' mvarConcepto.Orden                OK
        '///////////      PONERLA EN CANT1;1       /////////
        ' mTRABAJADOR.Clave                 OK
        ' mTRABAJADOR.CategoriaAnterior     OK
        ' mTRABAJADOR.TipoNomina            OK
        ' mTRABAJADOR.SueldoDiario          OK
        '///////////      PONERLA EN CANT1;1       /////////

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mvarTRABAJADOR As CLS_TRABAJADORc
        Try
            mvarCONCEPTOS = mCONCEPTOS
            mvarTRABAJADOR = mTRABAJADOR
            If mvarTRABAJADOR.Activo = True Then
                If mvarTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If mvarTRABAJADOR.ClaveCompania.Trim = "003" And mvarTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        mvarCONCEPTOS.Item("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC and NOGR from every concept in the collection, so it must run after all
    ''' perception concepts have their final Totals. Both are reset to 0 first, so running it again
    ''' does not add the same amounts twice.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mvarCONCEPTO As CLS_CONCEPTO

        ' mvarConcepto.Tipo             OK
        ' mvarConcepto.Clase            OK
        '///////////      PONERLA EN CANT1;1       /////////
        ' mvarConcepto.Tipo             OK
        ' mvarConcepto.Clase            OK
        ' mvarConcepto.Calcular         OK
        '///////////      PONERLA EN CANT1;1       /////////
        Try
            '////////////////////////////////////////////////////
            'MANERA REWULAR PARA ASIGNAR VALOR A PERCEPCIONES
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            ' A "P" concept with Totaliza set adds to PERC. A "P" concept of class "AJUSTE" adds
            ' to NOGR whatever its Totaliza flag, so an adjustment with Totaliza set counts in
            ' both.
            For Each mvarCONCEPTO In mCONCEPTOS

                If mvarCONCEPTO.TipoConcepto.Trim = "P" And mvarCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += mvarCONCEPTO.Total
                End If

                'NO GRAVABLE todo lo ajuste
                If mvarCONCEPTO.TipoConcepto.Trim = "P" And mvarCONCEPTO.ClaseCon.Trim = "AJUSTE" Then

                    mCONCEPTOS.Item("NOGR").Total += mvarCONCEPTO.Total

                End If

            Next mvarCONCEPTO

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU as the sum of Totals of all concepts of type "D" with Totaliza set. DEDU is
    ''' reset to 0 first so a repeated call starts fresh. It must run after every deduction concept
    ''' is final.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mvarCONCEPTO As CLS_CONCEPTO


        '///////////      PONERLA EN CANT1;1       /////////
        ' mvarConcepto.Tipo             OK
        ' mvarConcepto.Clase            OK
        ' mvarConcepto.Calcular         OK
        '///////////      PONERLA EN CANT1;1       /////////
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mvarCONCEPTO In mCONCEPTOS
                If mvarCONCEPTO.TipoConcepto.Trim = "D" And mvarCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += mvarCONCEPTO.Total
                End If
            Next mvarCONCEPTO

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
