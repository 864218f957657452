' Payroll deduction formulas for one worker and one period. Each function reads and writes concept
' entries looked up by code in the shared CLS_COLLECTION_CONCEPTOS, using shared settings in
' gPARAMS02 and lookup tables in MOD_TABLAS. Nearly every formula starts the same way: a concept
' marked Capturado takes its captured Cap1, and otherwise a value is computed. Several formulas
' read totals written earlier, so the caller must compute those first: 55 needs 51, 51A, 51B, 51C,
' PERC and 52; 54 needs 42; and 66 needs 56. Any exception is shown in a message box and the
' function ends early, keeping whatever totals it had already written.
#Region "IMPORTS"
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.CATALOGOS
Imports KARDEX
Imports PRENOMINA
Imports VACACIONES
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Strings
#End Region

Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO
#Region "Formulacion de los Conceptos"


#Region "CONCEPTOS DEDUCCIONES"

    ''' <summary>
    ''' Computes the IMSS deduction 52 from the worker's integrated salary, the day counts and the
    ''' latest row of the IMSS rate table. It also writes 52A, which is only the two capped
    ''' components (iv and cvte). When 52 is captured or the salary is below the threshold, 52A is
    ''' not touched.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODONAL As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORNAL As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALESNAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The daily UMA is the unit behind the three-UMA floor of icp and the ivst/cvst caps
            ' below.
            Dim uSumaSMBD As Double = gPARAMS02.UMA_Diario
            Dim uSMBD As Double = gPARAMS02.UMA_Diario
            ' Days in the month of the period's start date, which feed the 31-day extra-day rule
            ' further down.
            Dim diasEnElMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim uDiasCorte As Integer

            ' Monthly accumulation of DAUS net of DINCAP, DIASM and DIAST, taken from the annual
            ' collection rather than this period's totals.
            Dim parDIAS_A_DESCONTAR As Integer = mANUALES("DAUS").AcumuladoMensual
            parDIAS_A_DESCONTAR -= mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual

            ' The monthly count is kept, less seven, only when uDiasCorte reaches seven. Otherwise
            ' it is set to zero.
            If (uDiasCorte >= 7) Then
                parDIAS_A_DESCONTAR = parDIAS_A_DESCONTAR - 7
            Else
                parDIAS_A_DESCONTAR = 0
            End If

            ' This period's DAUS net of DINCAP, DIASM and DIAST. UDIAS_55 and UDIAS_56 subtract it
            ' again below.
            Dim parDIAS_CAPTURADOS As Integer = mCONCEPTOSNAL("DAUS").Total
            parDIAS_CAPTURADOS -= mCONCEPTOSNAL("DINCAP").Total + mCONCEPTOSNAL("DIASM").Total + mCONCEPTOSNAL("DIAST").Total

            Dim DiasAcumMensual As Integer = parDIAS_A_DESCONTAR + parDIAS_CAPTURADOS
            DiasAcumMensual = IIf(DiasAcumMensual < 0, 0, DiasAcumMensual)

            ' Base days to pay are the sum of DVIG, DPEND, DVAC and SEPD.
            Dim parDIAS_A_PAGAR As Integer = mCONCEPTOSNAL("DVIG").Total + mCONCEPTOSNAL("DPEND").Total + mCONCEPTOSNAL("DVAC").Total + mCONCEPTOSNAL("SEPD").Total
            Dim uFa_Dia As Integer = 0
            ' One extra day is paid only when all of these hold: a 31-day month, a period category
            ' starting with Q or M, a month-end period, worker CategoriaFactor "C", and
            ' PagoConfianza on. d_56 repeats this same rule.
            If diasEnElMes = 31 And (Mid(mPERIODONAL.Categoria, 1, 1) = "Q" Or Mid(mPERIODONAL.Categoria, 1, 1) = "M") And mPERIODONAL.IsMesFin And mTRABAJADORNAL.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                uFa_Dia = 1
            End If
            Dim UCONC52 As CLS_CONCEPTO = mCONCEPTOSNAL("52")
            parDIAS_A_PAGAR = parDIAS_A_PAGAR + uFa_Dia
            ' dias_, UDIAS_52A and UDIAS_54 are the days to pay less DINCAP, DIASM and DIAST.
            ' UDIAS_55 and UDIAS_56 also subtract the captured net days. Example: 15 days to pay,
            ' 2 captured and 1 DINCAP give 14 for the first three and 12 for the last two.
            Dim dias_ As Integer = parDIAS_A_PAGAR - (mCONCEPTOSNAL("DINCAP").Total + mCONCEPTOSNAL("DIASM").Total + mCONCEPTOSNAL("DIAST").Total)
            Dim UDIAS_52A As Integer = parDIAS_A_PAGAR - (mCONCEPTOSNAL("DINCAP").Total + mCONCEPTOSNAL("DIASM").Total + mCONCEPTOSNAL("DIAST").Total)
            Dim UDIAS_54 As Integer = parDIAS_A_PAGAR - (mCONCEPTOSNAL("DINCAP").Total + mCONCEPTOSNAL("DIASM").Total + mCONCEPTOSNAL("DIAST").Total)
            Dim UDIAS_55 As Integer = parDIAS_A_PAGAR - parDIAS_CAPTURADOS - (mCONCEPTOSNAL("DINCAP").Total + mCONCEPTOSNAL("DIASM").Total + mCONCEPTOSNAL("DIAST").Total)
            Dim UDIAS_56 As Integer = parDIAS_A_PAGAR - parDIAS_CAPTURADOS - (mCONCEPTOSNAL("DINCAP").Total + mCONCEPTOSNAL("DIASM").Total + mCONCEPTOSNAL("DIAST").Total)

            ' Each day count is floored at zero, so no component can turn negative from excess
            ' absences.
            dias_ = IIf(dias_ < 0, 0, dias_)
            UDIAS_52A = IIf(UDIAS_52A < 0, 0, UDIAS_52A)
            UDIAS_54 = IIf(UDIAS_54 < 0, 0, UDIAS_54)
            UDIAS_55 = IIf(UDIAS_55 < 0, 0, UDIAS_55)
            UDIAS_56 = IIf(UDIAS_56 < 0, 0, UDIAS_56)

            ' A captured 52 is taken verbatim from Cap1, and 52A keeps its previous value.
            If UCONC52.Capturado Then
                UCONC52.Total = UCONC52.Cap1
            Else
                ' Workers earning under 1.0452 times the minimum wage get no deduction. With a
                ' minimum of 100, a daily salary of 104 gives 52 = 0.
                If mTRABAJADORNAL.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOSNAL("52").Total = 0
                Else
                    Dim PMeses As Double = ((mCONCEPTOSNAL("DVAC").Total * mCONCEPTOSNAL("21").Total) + mCONCEPTOSNAL("30").Total) / 365
                    Dim Cont_Patr_Dia As Double = (mCONCEPTOSNAL("10").Total + mCONCEPTOSNAL("19").Total + mCONCEPTOSNAL("18").Total + mCONCEPTOSNAL("17").Total + mCONCEPTOSNAL("45").Total) / parDIAS_A_PAGAR

                    Dim pSUELDO_INTEGRADO As Double = mTRABAJADORNAL.SueldoIntegrado

                    Dim dtTABLA As DataRow()
                    ' Rates come from the most recent row dated up to the period's start date.
                    ' With no matching row every rate is zero, so 52 ends up
                    ' zero.
                    dtTABLA = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODONAL.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    Dim preCP As Double = 0
                    Dim preDT As Double = 0
                    Dim preCRP As Double = 0
                    Dim preIV As Double = 0
                    Dim preCV As Double = 0
                    Dim uCVST As Integer = 0
                    Dim uIVST As Integer = 0
                    If dtTABLA.Length > 0 Then
                        ' Null columns read as zero. cvst and ivst are whole numbers of UMA used
                        ' as salary caps for iv and cvte.
                        preCP = CDbl(IIf(Not IsDBNull(dtTABLA(0).Item("cpt")), dtTABLA(0).Item("cpt"), 0))
                        preDT = CDbl(IIf(Not IsDBNull(dtTABLA(0).Item("pdt")), dtTABLA(0).Item("pdt"), 0))
                        preCRP = CDbl(IIf(Not IsDBNull(dtTABLA(0).Item("crpt")), dtTABLA(0).Item("crpt"), 0))
                        preIV = CDbl(IIf(Not IsDBNull(dtTABLA(0).Item("ivt")), dtTABLA(0).Item("ivt"), 0))
                        preCV = CDbl(IIf(Not IsDBNull(dtTABLA(0).Item("cvt")), dtTABLA(0).Item("cvt"), 0))
                        uCVST = CInt(IIf(Not IsDBNull(dtTABLA(0).Item("cvst")), dtTABLA(0).Item("cvst"), 0))
                        uIVST = CInt(IIf(Not IsDBNull(dtTABLA(0).Item("ivst")), dtTABLA(0).Item("ivst"), 0))
                    End If

                    ' Only the salary above three UMA pays this rate. Example: integrated 500, UMA
                    ' 100, cpt 1.1 and 15 days give (500-300)*0.011*15 = 33. Salaries under three
                    ' UMA go negative here and are reset to zero.
                    Dim icp As Double = (pSUELDO_INTEGRADO - (uSumaSMBD * 3)) * (preCP / 100) * dias_
                    If icp < 0 Then icp = 0
                    ' idt and icrp charge their rate on the whole integrated salary, over their
                    ' own day counts.
                    Dim idt As Double = pSUELDO_INTEGRADO * (preDT / 100) * UDIAS_52A
                    Dim icrp As Double = pSUELDO_INTEGRADO * (preCRP / 100) * UDIAS_54
                    Dim iv As Double
                    ' The iv base is capped at ivst UMAs. Example: ivst 25 and UMA 100 give a cap
                    ' of 2500, so a salary of 3000 is charged as 2500. An ivst of 0 makes the cap
                    ' 0, so iv is 0.
                    If mTRABAJADORNAL.SueldoIntegrado >= (uIVST * uSumaSMBD) Then
                        iv = uSumaSMBD * uIVST * (preIV / 100) * UDIAS_55
                    Else
                        iv = mTRABAJADORNAL.SueldoIntegrado * (preIV / 100) * UDIAS_55
                    End If
                    Dim cvte As Double
                    ' cvte uses the same capping with cvst and the UMA.
                    If mTRABAJADORNAL.SueldoIntegrado >= (uCVST * uSumaSMBD) Then
                        cvte = uSumaSMBD * uCVST * (preCV / 100) * UDIAS_56
                    Else
                        cvte = mTRABAJADORNAL.SueldoIntegrado * (preCV / 100) * UDIAS_56
                    End If


                    If icp < 0 Then icp = 0
                    ' 52 is the sum of all five components.
                    mCONCEPTOSNAL("52").Total = icp + idt + icrp + iv + cvte

                    mCONCEPTOSNAL("52A").Total = iv + cvte

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53A gets an amount. Exento and Gravado are set to zero in every case,
    ''' including when the concept is not captured.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_("53A").Capturado Then mCONCEPTOS_("53A").Total = mCONCEPTOS_("53A").Cap1
            mCONCEPTOS_("53A").Exento = 0
            mCONCEPTOS_("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund 54 is always mirrored into 54A. The parameter order here puts mSALDOS before
    ''' mANUALES, unlike d_52 and d_56.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODONAL As CLS_PERIODO = mPERIODO

            If mCONCEPTOSNAL("54").Capturado Then
                mCONCEPTOSNAL("54").Total = mCONCEPTOSNAL("54").Cap1
                mCONCEPTOSNAL("54A").Total = mCONCEPTOSNAL("54").Cap1
            Else
                If mCONCEPTOSNAL("54").Capturado Then
                    mCONCEPTOSNAL("54").Total = mCONCEPTOSNAL("54").Cap1
                    mCONCEPTOSNAL("54A").Total = mCONCEPTOSNAL("54").Cap1

                Else
                    'Se calcula en base al concepto 42

                    mCONCEPTOSNAL("54").Total = mCONCEPTOSNAL("42").Total
                    ' Concept 42 must already be computed, since its total is copied into both 54
                    ' and 54A.
                    mCONCEPTOSNAL("54A").Total = mCONCEPTOSNAL("42").Total
                    ' A balance is copied only when mSALDOS holds an entry for that code.
                    ' Otherwise the concept keeps the Saldo it already had.
                    If Not mSALDOS("54") Is Nothing Then mCONCEPTOSNAL("54").Saldo = mSALDOS("54").Saldo
                    If Not mSALDOS("54A") Is Nothing Then mCONCEPTOSNAL("54A").Saldo = mSALDOS("54A").Saldo

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alimony 55 comes from CLS_CONCEPTO.CalculaPensionAlimenticia. It is given the totals of
    ''' PERC, 51A and 52, plus the sum of 51, 51B and 51C as perceptions, so all of these must be
    ''' final before this runs.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORNAL As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODONAL As CLS_PERIODO = mPERIODO

            If mCONCEPTOSNAL("55").Capturado Then
                mCONCEPTOSNAL("55").Total = mCONCEPTOSNAL("55").Cap1
            Else
                Dim dblPercepTotales As Double = mCONCEPTOSNAL("51").Total _
                            + mCONCEPTOSNAL("51B").Total _
                            + mCONCEPTOSNAL("51C").Total

                ' The worker's basic kardex is loaded before the pension call, which also receives
                ' the company and worker keys.
                mTRABAJADORNAL.LoadKardexBasico()
                mCONCEPTOSNAL("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADORNAL.ClaveCompania, _
                            mTRABAJADORNAL.Clave, _
                            mPERIODONAL.TipoNomina, _
                            mPERIODONAL.Clave, _
                            mCONCEPTOSNAL("PERC").Total, _
                            dblPercepTotales, _
                            mCONCEPTOSNAL("51A").Total, _
                            mCONCEPTOSNAL("52").Total, _
                            0, _
                            0, _
                            0, _
                            0, _
                            0)

            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Infonavit credit deduction 56 from the credit type, the value stored on the
    ''' worker and a count of days. Type 1 and 4 are a percentage of the integrated salary, type 2
    ''' is a fixed monthly amount, and type 3 is a number of daily minimum wages or UMAs.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODONAL As CLS_PERIODO = mPERIODO
            Dim mANUALESNAL As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJADORNAL As CLS_TRABAJADORc = mTRABAJADOR

            Dim d_INF_DIAS As Double = System.DateTime.DaysInMonth(mPERIODONAL.FechaInicial.Year, mPERIODONAL.FechaInicial.Month)
            Dim f_Dia As Integer = 0
            If d_INF_DIAS = 31 And (Mid(mPERIODONAL.Categoria, 1, 1) = "Q" Or Mid(mPERIODONAL.Categoria, 1, 1) = "M") And mPERIODONAL.IsMesFin And mTRABAJADORNAL.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                f_Dia = 1
            End If
            Dim Divisor_Factor_Salario As Integer
            ' Weekly periods split the per-sequence amount over 7 days, and Q and M periods over
            ' the period's Dias. Example: a Q period of 15 days uses 15.
            If Mid(mPERIODONAL.Categoria, 1, 1) = "S" Then
                Divisor_Factor_Salario = 7
            ElseIf Mid(mPERIODONAL.Categoria, 1, 1) = "Q" Or Mid(mPERIODONAL.Categoria, 1, 1) = "M" Then
                Divisor_Factor_Salario = mPERIODONAL.Dias
            End If

            Dim mCONCEPTOSNAL As CLS_CONCEPTO = mCONCEPTOS("56")

            If mCONCEPTOSNAL.Capturado Then
                mCONCEPTOSNAL.Total = mCONCEPTOSNAL.Cap1
            Else
                ' A Tipo_mov_infonavit of 1 forces 56 to zero. Credit types other than 1 to 4
                ' leave the total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    Dim cFalta As Double = 0
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or _
                        mTRABAJADOR.TipoCredito = 4 Then
                        ' Proportional credits start from DiasCalculoInfonavit and subtract one
                        ' day per absence row (types F, O, P, R, S) and per incapacity row (types
                        ' I, M, T) dated between the credit start and the period end. Example: 15
                        ' days less 2 absences and 1 incapacity gives 12. The result is floored at
                        ' zero.
                        If mTRABAJADOR.InfonavitProporcional Then
                            cFalta = mTRABAJADOR.DiasCalculoInfonavit
                            ' The worker key is trimmed so it matches the table's key, and the
                            ' date range closes on the period's last day.
                            Dim strfiltro As String = "(cve146='" + mTRABAJADORNAL.Clave.Trim + "') and (fha194>=#" & Format(mTRABAJADORNAL.FechaIniciaCredito, "MM/dd/yyyy") & "# and fha194<=#" & Format(mPERIODONAL.FechaFinal, "MM/dd/yyyy") & "#) and (tipo IN ('F','O','P','R','S'))"
                            Dim dtDiasFaltas As DataRow() = MOD_TABLAS.gdtFALTAS.Select(strfiltro)
                            Dim nFaltas As Integer = dtDiasFaltas.Length


                            strfiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADORNAL.Clave.Trim + "') and (FECHA>=#" & Format(mTRABAJADORNAL.FechaIniciaCredito, "MM/dd/yyyy") & "# and FECHA<=#" & Format(mPERIODONAL.FechaFinal, "MM/dd/yyyy") & "#) and (tipo in ('I','M','T'))"
                            dtDiasFaltas = MOD_TABLAS.gdtINCAPACIDADES.Select(strfiltro)
                            nFaltas += dtDiasFaltas.Length
                            cFalta = cFalta - nFaltas

                            If cFalta <= 0 Then
                                cFalta = 0
                            End If
                        Else
                            ' Non-proportional credits count the days in DNOM, DVAC, DIASC, DPEND
                            ' and SEPD, plus the 31-day extra day.
                            cFalta = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + _
                                     mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            cFalta += f_Dia
                        End If
                        Dim DestNetoAux As Double = 0
                        Dim ValorCredito As Double = 0
                        Dim uSMD As Double

                        ' For types 1 and 4, credits granted up to the cutoff date look up their
                        ' percentage in a discount table. Later credits use ValorCredito directly.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            'si es tipo credito 1 calcular el descuento Segun Tabla 
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                uSMD = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                ' The integrated salary is expressed in minimum wages. Example:
                                ' 400 / 100 = 4 selects the row with Rango_inferior < 4 <=
                                ' Rango_superior. If no row matches, ValorCredito stays 0 and so
                                ' does the deduction.
                                Dim uRango As Double = (mTRABAJADOR.SueldoIntegrado / uSMD)
                                Dim Rango As DataRow()
                                Rango = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & uRango & " AND Rango_superior >= " & uRango)
                                If Rango.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the matching table
                                    ' column. Any other value is used as the percentage itself.
                                    If mTRABAJADORNAL.ValorCredito = 20 Then
                                        ValorCredito = Rango(0)("20%")
                                    ElseIf mTRABAJADORNAL.ValorCredito = 25 Then
                                        ValorCredito = Rango(0)("25%")
                                    ElseIf mTRABAJADORNAL.ValorCredito = 30 Then
                                        ValorCredito = Rango(0)("30%")
                                    Else
                                        ValorCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If

                            Else
                                ValorCredito = mTRABAJADOR.ValorCredito
                            End If
                            ' Percentage of the integrated salary times the days. Example: 20% of
                            ' 400 over 15 days gives 1200.
                            mCONCEPTOSNAL.Total = ValorCredito * (mTRABAJADOR.SueldoIntegrado * cFalta) / 100
                            DestNetoAux = mTRABAJADOR.SueldoIntegrado * d_INF_DIAS * (ValorCredito / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount is split across the month's sequences and
                            ' then per day. Example: 3000 / 2 / 15 * 15 days = 1500.
                            ' Divisor_Factor_Salario is set only for S, Q and M periods.
                            mCONCEPTOSNAL.Total = mTRABAJADOR.ValorCredito / mPERIODONAL.SecuenciasMes / Divisor_Factor_Salario * cFalta
                            DestNetoAux = mTRABAJADOR.ValorCredito
                            DestNetoAux = DestNetoAux / 30 * d_INF_DIAS
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim SM_ As Double
                            ' Type 3 credits count in UMA when Aplica_Uma is "SI", and in minimum
                            ' wage otherwise. Example: 100 * 30 / 2 sequences / 15 * 15 days =
                            ' 1500.
                            SM_ = IIf(mTRABAJADORNAL.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mCONCEPTOSNAL.Total = SM_ * mTRABAJADOR.ValorCredito / mPERIODONAL.SecuenciasMes / Divisor_Factor_Salario * cFalta

                            DestNetoAux = SM_ * mTRABAJADOR.ValorCredito
                            DestNetoAux = DestNetoAux / 30 * d_INF_DIAS

                        End If
                    End If
                Else
                    mCONCEPTOSNAL.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Infonavit adjustment 56A only ever takes a captured amount.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSNAL("56A").Capturado Then mCONCEPTOSNAL("56A").Total = mCONCEPTOSNAL("56A").Cap1
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union dues 58 use the formula described below, a sketch of a formula rather than a fixed
    ''' amount.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODONAL As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORNAL As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALESNAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            'Cuota Sindical
            'Es un concepto por día que se calcula de la siguiente manera: 
            '(No. de Días de vigencia + prestaciones de sueldo (SEPD) 
            'menos (-) Días de ausencias (faltas + incapacidades)) x 
            'Porcentaje de Cuota x Sueldo Diario
            If mCONCEPTOSNAL("58").Capturado Then
                mCONCEPTOSNAL("58").Total = mCONCEPTOSNAL("58").Cap1
            Else
                ' The percentage is multiplied in as is, so it must be stored as a fraction.
                ' Example: (15 + 0 - 1) days * 300 * 0.02 = 84.
                mCONCEPTOSNAL("58").Total = (mCONCEPTOSNAL("DVIG").Total + mCONCEPTOSNAL("SEPD").Total - mCONCEPTOSNAL("DAUS").Total) * mTRABAJADORNAL.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje

            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Canteen 59 is reset to zero first, so it is zero unless captured. Cap1 is an amount and
    ''' takes priority. Otherwise Cap2 is multiplied by the Alimentos parameter, e.g. 10 * 25 = 250.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORNAL As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODONAL As CLS_PERIODO = mPERIODO

            mCONCEPTOSNAL("59").Total = 0

            If mCONCEPTOSNAL("59").Capturado Then
                If mCONCEPTOSNAL("59").Cap1 <> 0 Then
                    mCONCEPTOSNAL("59").Total = mCONCEPTOSNAL("59").Cap1
                ElseIf mCONCEPTOSNAL("59").Cap2 <> 0 Then
                    mCONCEPTOSNAL("59").Total = (mCONCEPTOSNAL("59").Cap2 * gPARAMS02.Alimentos)
                Else
                    mCONCEPTOSNAL("59").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance 60A is reset, then filled from Cap1 when captured. Otherwise CategoriaFactor
    ''' "S" takes SeguroVidaSindicato, and any other category takes SeguroVidaConfianza.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORNAL As CLS_TRABAJADORc = mTRABAJADOR
            mCONCEPTOSNAL("60A").Total = 0
            If mCONCEPTOSNAL("60A").Capturado Then
                mCONCEPTOSNAL("60A").Total = mCONCEPTOSNAL("60A").Cap1
            Else
                If mTRABAJADORNAL.CategoriaFactor = "S" Then
                    mCONCEPTOSNAL("60A").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    mCONCEPTOSNAL("60A").Total = gPARAMS02.SeguroVidaConfianza
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance 61: a nonzero Cap1 is a number of days priced at SueldoDiario, for example 2
    ''' * 300 = 600, while Cap2 is a plain amount. Unlike 59, a non-captured 61 is not reset, so it
    ''' keeps its prior total.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORNAL As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOSNAL("61").Capturado Then
                If mCONCEPTOSNAL("61").Cap1 <> 0 Then
                    mCONCEPTOSNAL("61").Total = mTRABAJADORNAL.SueldoDiario * mCONCEPTOSNAL("61").Cap1
                ElseIf mCONCEPTOSNAL("61").Cap2 <> 0 Then
                    mCONCEPTOSNAL("61").Total = mCONCEPTOSNAL("61").Cap2
                Else
                    mCONCEPTOSNAL("61").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Savings-box loan 63 only takes a captured amount. Otherwise its total is left as it was.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSNAL("63").Capturado Then mCONCEPTOSNAL("63").Total = mCONCEPTOSNAL("63").Cap1
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other deductions 65 follow the same captured-only rule as 63.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSNAL("65").Capturado Then mCONCEPTOSNAL("65").Total = mCONCEPTOSNAL("65").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Housing insurance 66 is charged only while 56 is nonzero, so d_56 must run first. The amount
    ''' spreads the PolizaSeguroInfonavit policy across the bimester and stops once the bimester
    ''' accumulation reaches it.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORNAL As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODONAL As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALESNAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mCONCEPTOSNAL("56").Total <> 0 Then
                If mCONCEPTOSNAL("66").Capturado Then
                    mCONCEPTOSNAL("66").Total = mCONCEPTOSNAL("66").Cap1
                Else
                    ' Example: a policy of 120 with 4 periods charges 30 per period. At bimester
                    ' end it charges what is left, so 90 already accumulated gives 30 and 100
                    ' gives 20. At 120 or more it charges 0.
                    If mANUALESNAL("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If mPERIODONAL.IsBimestreFin Then
                            mCONCEPTOSNAL("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESNAL("66").AcumuladoBimestral
                        Else
                            mCONCEPTOSNAL("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODONAL.PeriodosBimestre
                        End If
                    Else
                        mCONCEPTOSNAL("66").Total = 0
                    End If
                End If
            Else
                mCONCEPTOSNAL("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Responsibilities 68 only takes a captured amount, and its total is otherwise untouched.
    ''' </summary>
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSNAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSNAL("68").Capturado Then mCONCEPTOSNAL("68").Total = mCONCEPTOSNAL("68").Cap1
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

#End Region


#End Region


End Class
