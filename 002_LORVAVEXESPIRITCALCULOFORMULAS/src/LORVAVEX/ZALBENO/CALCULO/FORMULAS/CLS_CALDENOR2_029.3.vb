' Computes one worker's totals for a pay period by writing the Total, and sometimes Cap1, of
' concepts in the shared collection, each keyed by a code such as DVIG, DAUS or PIMSP. The methods
' feed each other through that collection, so call order matters: DVIG needs DVAC, DIASC and DPXP
' first, SEPD reads DVIG and DNOM and rewrites DAUS, the provisions read DAUS, DINCAP, DNOM and
' DPEND, and PERC sums perceptions so it belongs last. DVIG, DAUS and DINCAP take a captured value
' in place of the computed one. Rates and factors come from the global gPARAMS02 settings and
' MOD_TABLAS tables, looked up by period date, worker key, worker type and seniority. Each method
' catches its own exceptions and shows them in a message box, so a failure leaves earlier writes
' in place and the run goes on.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports MinetraLogic
Imports System.Data.OleDb

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO


    'Rem *************************
    'Rem
    'Rem
    'Rem 		DVIG_DIAS_TRABAJADOR_(DVAC+DIASC+DPXP)
    'Rem
    'Rem *************************
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I As Integer
        Dim mCONCEPTO As CLS_CONCEPTO

        Dim DiasVac As Double = 0
        Dim llpxp As Double = 0

        Dim mTrab As CLS_TRABAJADORc
        Dim lPeriodo As CLS_PERIODO
        Dim lConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            mTrab = mTRABAJADOR
            lPeriodo = mPERIODO
            lConceptos = mCONCEPTOS

            ' A captured DVIG wins: its Cap1 becomes the total and nothing below runs, so the
            ' computed value never replaces a manual one.
            If lConceptos("DVIG").Capturado Then
                lConceptos("DVIG").Total = lConceptos("DVIG").Cap1
                Exit Function
            End If

            ' DiasVac sums the three day concepts subtracted from the worker's worked days; they
            ' must already hold this period's totals.
            DiasVac = lConceptos("DVAC").Total + lConceptos("DIASC").Total + lConceptos("DPXP").Total
            ' llpxp sums five other day concepts; here it only feeds the test below and is never
            ' subtracted.
            llpxp = lConceptos("DIASF").Total + lConceptos("DIASO").Total + lConceptos("DIASP").Total + lConceptos("DIASR").Total + lConceptos("DIASS").Total
            ' Example: DiasTrabajados 15, DVAC 2, DIASC 0, DPXP 1 gives DVIG 15 - 3 = 12.
            lConceptos("DVIG").Total = mTrab.DiasTrabajados - DiasVac

            If gPARAMS02.PagoVigencia = "NO" Then
                ' With PagoVigencia "NO" and a category starting with Q, DVIG is reset to the full
                ' worked days when those five concepts together exceed them; e.g. worked 15, llpxp
                ' 16 gives DVIG 15 whatever DiasVac was.
                If Mid(lPeriodo.Categoria, 1, 1) = "Q" And llpxp > mTrab.DiasTrabajados Then
                    lConceptos("DVIG").Total = mTrab.DiasTrabajados
                End If
            End If


            ' Floor at zero: worked 10 minus 12 subtracted days would give -2, stored as 0.
            If lConceptos("DVIG").Total < 0 Then lConceptos("DVIG").Total = 0

        Catch ex As Exception
            ' The error is shown and swallowed; DVIG keeps whatever total was last written to it.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try


    End Function


    'Rem ******************************************************
    'Rem
    'Rem
    'Rem 		 SEPD_SEPTIMO_DIA
    'Rem
    'Rem ******************************************************
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim G As Integer
        Dim mConcepto As CLS_CONCEPTO

        Dim mTrab As CLS_TRABAJADORc
        Dim lPeriodo As CLS_PERIODO
        Dim lConceptos As CLS_COLLECTION_CONCEPTOS

        Dim vdvig As Single
        Dim contDAUS As Integer = 0

        Dim vSEPT As Object


        Try
            mTrab = mTRABAJADOR
            lPeriodo = mPERIODO
            lConceptos = mCONCEPTOS


            If gPARAMS02.PagoVigencia = "NO" Then
                vSEPT = lConceptos("DNOM").Total / 6

            Else

                vSEPT = lConceptos("DVIG").Total / 6

            End If

            ' Both values are set whatever PagoVigencia says: Cap1 is a sixth of DNOM and Total a
            ' sixth of DVIG, e.g. DVIG 12 gives Total 2.
            lConceptos("SEPD").Cap1 = lConceptos("DNOM").Total / 6

            lConceptos("SEPD").Total = lConceptos("DVIG").Total / 6


            ' A period of exactly 7 days gets no SEPD, so both values just computed are zeroed.
            If lPeriodo.Dias = 7 Then
                lConceptos("SEPD").Cap1 = 0
                lConceptos("SEPD").Total = 0
            End If


            ' DAUS is also written by c_DAUS_DiasAusentismos; whichever of the two runs later
            ' decides the value that PIMSP, PINFP and SAR subtract.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' DAUS becomes the sum of eight absence-day concepts, which must already be
                ' computed for this period.
                lConceptos("DAUS").Total = lConceptos("DIASF").Total + lConceptos("DINCAP").Total + lConceptos("DIASM").Total + lConceptos("DIAST").Total + lConceptos("DIASO").Total + lConceptos("DIASP").Total + lConceptos("DIASR").Total + lConceptos("DIASS").Total
            Else
                ' With PagoVigencia other than "NO", DAUS is fixed at 7 days.
                lConceptos("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    'Rem *************************
    'Rem
    'Rem
    'Rem 		DAUS_DIAS_AUSENTISMO_()
    'Rem
    'Rem *************************
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mTrab As CLS_TRABAJADORc
        Dim lConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            mTrab = mTRABAJADOR
            lConceptos = mCONCEPTOS

            ' A nonzero Cap1 or the Capturado flag makes Cap1 the total, so a captured zero is
            ' kept as zero and the worker's own figure is ignored.
            If lConceptos("DAUS").Cap1 <> 0 Or lConceptos("DAUS").Capturado Then
                lConceptos("DAUS").Total = lConceptos("DAUS").Cap1
                Exit Function


            End If

            ' With no capture, the total comes straight from the worker's DiasAusentismo property.
            lConceptos("DAUS").Total = mTrab.DiasAusentismo


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function


    'Rem *************************
    'Rem
    'Rem
    'Rem 		DPE_DIAS_PERMISO_ESPECIAL_CRYSTAL_
    'Rem
    'Rem *************************

    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim G As Integer
        Dim mConcepto As CLS_CONCEPTO

        Dim mTrab As CLS_TRABAJADORc
        Dim lPeriodo As CLS_PERIODO
        Dim lConceptos As CLS_COLLECTION_CONCEPTOS

        Dim strSql As String
        Dim rsP As DataTable
        Dim idx As Integer
        Dim DiasSuf As Double = 0
        Dim DiasOdondo As Double = 0
        Dim ll_PErmisoEspecial As Integer
        Dim ll_inc As Integer
        Dim dtPE() As DataRow

        Try
            mTrab = mTRABAJADOR
            lConceptos = mCONCEPTOS
            lPeriodo = mPERIODO
            ' GetAusentismos supplies the worker's absence rows; if it returns Nothing, DPE
            ' becomes 0 because ll_PErmisoEspecial keeps its default.
            rsP = mTrab.GetAusentismos()


            If Not rsP Is Nothing Then
                ' DataTable.Select date literals are written as #MM/dd/yyyy#; both period bounds
                ' are inclusive and only rows of type 'PE' pass.
                strSql = "(fecha_ausentismo>=#" & Format(lPeriodo.FechaInicial, "MM/dd/yyyy") & "#) " & _
                      "AND (fecha_ausentismo<=#" & Format(lPeriodo.FechaFinal, "MM/dd/yyyy") & "#) " & _
                      "AND (tipo_ausentismo IN ('PE'))"

                dtPE = rsP.Select(strSql)

                ' Each matching row counts as one day, so two rows with the same date count twice.
                ll_PErmisoEspecial = dtPE.Length
            End If

            lConceptos("DPE").Total = ll_PErmisoEspecial

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try


    End Function

    'Rem ******************************************************
    'Rem
    'Rem
    'Rem 		DDESC_DIAS_DESCANSO_
    'Rem
    'Rem ******************************************************
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS

            lConceptos = mCONCEPTOS

            ' Unlike DAUS and DINCAP, no captured value is checked; the worker's DiasDescanso
            ' always becomes the total.
            lConceptos("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    'Rem *************************
    'Rem
    'Rem
    'Rem 		DINCAP_DIAS_INCAPACIDAD_()
    'Rem
    'Rem *************************
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim lConceptos As CLS_COLLECTION_CONCEPTOS

            lConceptos = mCONCEPTOS

            ' Same capture rule as DAUS: a nonzero Cap1 or Capturado makes Cap1 the total and
            ' skips the worker's DiasIncapacidad.
            If lConceptos("DINCAP").Cap1 <> 0 Or lConceptos("DINCAP").Capturado Then
                lConceptos("DINCAP").Total = lConceptos("DINCAP").Cap1
                Exit Function


            End If

            lConceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    'Rem *************************************************************************
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PagaMaximo, PagaMedio, Riesgos As Double
        Dim mTrab As CLS_TRABAJADORc
        Dim lConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lPeriodo As CLS_PERIODO

        Dim DiasUMA As Double
        Dim dtRows() As DataRow
        Dim drRow As DataRow

        Dim Cfp, Cpp, Pdp, Crpp, Ivp, guard, ivst, contV, cvp, APINF As Double
        Dim ENF_PET_FIJA, ENF_PET_EXC, ENF_PET_DIN, ENF_PET_PEN, RIESGOS_TRABAJO, PROV_CONTINGENCIA_POSTERIOR, GUARDERIAS_PRESTACIONES_SOCIALES, PROV_CV, PROV_APINF As Double

        Try
            lPeriodo = mPERIODO
            lConceptos = mCONCEPTOS
            mTrab = mTRABAJADOR

            ' AplicaUma "SI" bases the caps on the UMA_Diario parameter; any other value uses
            ' SalarioMinimoDf.
            DiasUMA = IIf(lConceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The caps are 25 times and 3 times that daily base; e.g. a base of 100 gives 2500 and
            ' 300.
            PagaMaximo = DiasUMA * 25
            PagaMedio = DiasUMA * 3

            Dim DiasT As Integer
            Dim DiasIncap As Integer
            Dim ii As Integer
            Dim ll_dias As Integer = Date.DaysInMonth(Year(lPeriodo.FechaInicial), Month(lPeriodo.FechaInicial))

            ii = 0
            ' The newest rate row dated on or before the period start is used. With no row,
            ' every rate stays 0.
            dtRows = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & lPeriodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            If dtRows.Length > 0 Then
                drRow = dtRows(0)

                ' These five columns and guard and ivst are read without a DBNull check, so the
                ' chosen row must have them filled; only retiro, cvp and APINF fall back to 0.
                Cfp = drRow("cfp")
                Cpp = drRow("cpp")
                Pdp = drRow("pdp")
                Crpp = drRow("crpp")
                Ivp = drRow("ivp")

                guard = drRow("guard")
                ivst = drRow("ivst")

                contV = IIf(Not IsDBNull(drRow("retiro")), drRow("retiro"), 0)
                cvp = IIf(Not IsDBNull(drRow("cvp")), drRow("cvp"), 0)
                APINF = IIf(Not IsDBNull(drRow("APINF")), drRow("APINF"), 0)

            End If


            ' DiasT is DAUS less DINCAP, so incapacity days are not counted twice when both are
            ' subtracted below; e.g. DAUS 3 and DINCAP 1 give DiasT 2, and DiasIncap + DiasT gives
            ' back 3.
            DiasT = lConceptos("DAUS").Total - lConceptos("DINCAP").Total

            'dias de incapacidad
            DiasIncap = lConceptos("DINCAP").Total

            ' The first employer-registration row for the worker's key supplies the risk
            ' percentage; with no row the risk part is 0.
            dtRows = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If dtRows.Length > 0 Then
                drRow = dtRows(0)
                Riesgos = drRow("RIESGO_TRABAJO")
            Else
                Riesgos = 0
            End If


            'cuota fija
            ENF_PET_FIJA = DiasUMA * (lPeriodo.Dias + ii - DiasIncap) * (Cfp / 100)

            'Excedente
            If mTRABAJADOR.SueldoIntegrado > PagaMedio Then
                ' Only the part of SueldoIntegrado above the 3x cap is charged; e.g. integrated
                ' 400, base 100, 15 days, Cpp 1: (400 - 300) x 15 x 0.01 = 15.
                ENF_PET_EXC = (mTRABAJADOR.SueldoIntegrado - PagaMedio) * (lPeriodo.Dias + ii - DiasIncap) * (Cpp / 100)
            Else
                ENF_PET_EXC = 0
            End If

            'Prestaciones en dinero
            ENF_PET_DIN = mTRABAJADOR.SueldoIntegrado * (lPeriodo.Dias + ii - DiasIncap) * (Pdp / 100)

            ENF_PET_PEN = mTRABAJADOR.SueldoIntegrado * (lPeriodo.Dias + ii - DiasIncap) * (Crpp / 100)

            ' From here on, the day count subtracts DiasIncap + DiasT, which is all of DAUS, while
            ' the parts above subtract only incapacity days.
            RIESGOS_TRABAJO = mTRABAJADOR.SueldoIntegrado * (lPeriodo.Dias + ii - (DiasIncap + DiasT)) * (Riesgos / 100)

            'Invalidez y vida
            If mTRABAJADOR.SueldoIntegrado >= PagaMaximo Then
                ' At or above the 25x cap, the salary base becomes DiasUMA times ivst instead of
                ' the worker's integrated salary; the same switch is made for PROV_CV below.
                PROV_CONTINGENCIA_POSTERIOR = DiasUMA * ivst * (lPeriodo.Dias - (DiasIncap + DiasT)) * (Ivp / 100)
            Else
                PROV_CONTINGENCIA_POSTERIOR = mTRABAJADOR.SueldoIntegrado * (lPeriodo.Dias + ii - (DiasIncap + DiasT)) * (Ivp / 100)
            End If


            'Guarderias y prestaciones sociales
            GUARDERIAS_PRESTACIONES_SOCIALES = mTRABAJADOR.SueldoIntegrado * (lPeriodo.Dias + ii - (DiasIncap + DiasT)) * (guard / 100)

            'Cesantia y vejez
            If mTRABAJADOR.SueldoIntegrado >= PagaMaximo Then
                PROV_CV = DiasUMA * ivst * (lPeriodo.Dias + ii - (DiasIncap + DiasT)) * (cvp / 100)
                PROV_APINF = DiasUMA * ivst * (lConceptos("DNOM").Total + lConceptos("DPEND").Total + ii) * (APINF / 100)
            Else
                PROV_CV = mTRABAJADOR.SueldoIntegrado * (lPeriodo.Dias + ii - (DiasIncap + DiasT)) * (cvp / 100)
                PROV_APINF = mTRABAJADOR.SueldoIntegrado * (lConceptos("DNOM").Total + lConceptos("DPEND").Total + ii) * (APINF / 100)
            End If

            ' PROIV and PROCV receive their own parts separately, and PIMSP receives the sum of
            ' the eight components listed.
            lConceptos("PROIV").Total = PROV_CONTINGENCIA_POSTERIOR
            lConceptos("PROCV").Total = PROV_CV
            lConceptos("PIMSP").Total = ENF_PET_FIJA + ENF_PET_EXC + ENF_PET_DIN + ENF_PET_PEN + RIESGOS_TRABAJO + PROV_CONTINGENCIA_POSTERIOR + GUARDERIAS_PRESTACIONES_SOCIALES + PROV_CV

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lPeriodo As CLS_PERIODO

            mTrab = mTRABAJADOR
            lConceptos = mCONCEPTOS
            lPeriodo = mPERIODO


            Dim ll_dias As Integer = Date.DaysInMonth(Year(lPeriodo.FechaInicial), Month(lPeriodo.FechaInicial))

            Dim dia As Integer = 0

            ' 5% INFONAVIT, un dia mas en meses de 31 dias si el trabajador es empleado de confianza
            If ll_dias = 31 And Mid(lPeriodo.Categoria, 1, 1) = "Q" And lPeriodo.IsMesFin And Mid(mTrab.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                ' The extra day applies only when all five tests hold: a 31-day month, a category
                ' starting with Q, IsMesFin set, a worker type starting with C, and PagoConfianza
                ' on.
                dia = 1
            End If

            ' Assigning DAUS to an Integer rounds a fractional total to the nearest whole number,
            ' with halves going to the even number, as VB conversion does.
            Dim diasT As Integer = lConceptos("DAUS").Total

            ' Example: integrated 500, 15 period days, extra day 1, DAUS 2 gives 500 x 14 x 0.05 =
            ' 350.
            lConceptos("PINFP").Total = mTrab.SueldoIntegrado * (lPeriodo.Dias + dia - diasT) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function


    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim ld_ProvAguinaldo As Double = 0
            lConceptos = mCONCEPTOS

            ' Completed years plus one. Someone hired in December, with a period ending the
            ' next January, gets seniority 1.
            Dim Dp As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dtTI() As DataRow
            Dim dr As DataRow

            ' The row is found by worker type and seniority, with antiguedad compared as a quoted
            ' string; with no matching row the provision stays 0.
            dtTI = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dp & "'")
            If dtTI.Length > 0 Then
                dr = dtTI(0)
                ' dias_aguinaldo is held as an Integer, but dividing by 365 with / gives a
                ' fractional Double.
                Dim ld_AguinaldoP As Integer = dr("dias_aguinaldo")
                ' Example: 15 days, DNOM 15, DPEND 0, SueldoDiario 300 gives 15 / 365 x 15 x 300,
                ' about 184.93.
                ld_ProvAguinaldo = ld_AguinaldoP / 365 * (lConceptos("DNOM").Total + lConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            lConceptos("PROAG").Total = ld_ProvAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mTrab As CLS_TRABAJADORc
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lPeriodo As CLS_PERIODO
            Dim ld_ProvAguinaldo As Double = 0

            lConceptos = mCONCEPTOS
            mTrab = mTRABAJADOR
            lPeriodo = mPERIODO

            'PARA EL DIA 31 *******************************************************
            Dim ll_dias As Integer = Date.DaysInMonth(Year(lPeriodo.FechaInicial), Month(lPeriodo.FechaInicial))

            Dim dia As Integer = 0

            'Para el dia 31
            If ll_dias = 31 And Mid(lPeriodo.Categoria, 1, 1) = "Q" And lPeriodo.IsMesFin And Mid(mTrab.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                dia = 1
            End If

            Dim Dp As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            Dim dtTI() As DataRow
            Dim dr As DataRow

            dtTI = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dp & "'")

            If dtTI.Length > 0 Then
                dr = dtTI(0)
                Dim ld_Aguinaldo As Integer = dr("dias_aguinaldo")
                ' Unlike PROAG, the day count adds the extra day; with the PROAG example and dia 1
                ' it gives 15 / 365 x 16 x 300, about 197.26.
                ld_ProvAguinaldo = ld_Aguinaldo / 365 * (lConceptos("DNOM").Total + lConceptos("DPEND").Total + dia) * mTRABAJADOR.SueldoDiario
            End If
            lConceptos("AGUI").Total = ld_ProvAguinaldo


        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dia As Integer
        Try
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mTrab As CLS_TRABAJADORc
            Dim lPeriodo As CLS_PERIODO
            Dim ld_ProvVacaciones As Double = 0

            lConceptos = mCONCEPTOS
            mTrab = mTRABAJADOR
            lPeriodo = mPERIODO

            Dim ll_dias As Integer = Date.DaysInMonth(Year(lPeriodo.FechaInicial), Month(lPeriodo.FechaInicial))

            dia = 0

            If ll_dias = 31 And Mid(lPeriodo.Categoria, 1, 1) = "Q" And lPeriodo.IsMesFin And Mid(mTrab.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                dia = 1
            End If

            'VACACIONES **********************************
            Dim Dp As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dtTI() As DataRow
            Dim dr As DataRow

            ' Same lookup as the aguinaldo methods, but the dias_vacaciones column is used.
            dtTI = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dp & "'")

            If dtTI.Length > 0 Then
                dr = dtTI(0)
                Dim ld_VacacionesP As Integer = dr("dias_vacaciones")
                ' Example: 12 vacation days, DNOM 15, DPEND 0, dia 0, SueldoDiario 300 gives 12 /
                ' 365 x 15 x 300, about 147.95.
                ld_ProvVacaciones = ld_VacacionesP / 365 * (lConceptos("DNOM").Total + lConceptos("DPEND").Total + dia) * mTRABAJADOR.SueldoDiario
            End If
            lConceptos("PVAC").Total = ld_ProvVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try


    End Function


    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim ld_ProvPrima As Double = 0
            lConceptos = mCONCEPTOS

            Dim Dp As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dtTI() As DataRow
            Dim dr As DataRow

            dtTI = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dp & "'")
            If dtTI.Length > 0 Then
                dr = dtTI(0)
                Dim ld_VacacionesP As Integer = dr("dias_vacaciones")
                ' porcentaje_prima is a percentage and is divided by 100 below.
                Dim ld_PrimaVacacionesP As Double = dr("porcentaje_prima")
                ' Unlike PVAC, no extra day is added; with the PVAC example and porcentaje_prima
                ' 25 the result is about 147.95 x 0.25 = 36.99.
                ld_ProvPrima = ld_VacacionesP / 365 * (lConceptos("DNOM").Total + lConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (ld_PrimaVacacionesP / 100)
            End If
            lConceptos("PROPV").Total = ld_ProvPrima


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mTrab As CLS_TRABAJADORc
            Dim lPeriodo As CLS_PERIODO
            Dim PROV_SAR As Double

            lConceptos = mCONCEPTOS
            mTrab = mTRABAJADOR
            lPeriodo = mPERIODO

            Dim ll_dias As Integer = Date.DaysInMonth(Year(lPeriodo.FechaInicial), Month(lPeriodo.FechaInicial))

            Dim dia As Integer = 0

            'PARA EL DIA 31 *********************************************************
            'Para el dia 31
            If ll_dias = 31 And Mid(lPeriodo.Categoria, 1, 1) = "Q" And lPeriodo.IsMesFin And Mid(mTrab.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                dia = 1
            End If

            ' Same rounding of DAUS to an Integer as in the INFONAVIT provision.
            Dim diasT As Integer = lConceptos("DAUS").Total
            ' Example: integrated 500, 15 days, dia 0, DAUS 2 gives 500 x 13 x 0.02 = 130.
            PROV_SAR = mTRABAJADOR.SueldoIntegrado * (lPeriodo.Dias + dia - diasT) * 0.02
            lConceptos("SAR").Total = PROV_SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mTrab As CLS_TRABAJADORc

            lConceptos = mCONCEPTOS
            mTrab = mTRABAJADOR

            ' Inactive workers leave AYDE with whatever total it already held.
            If mTrab.Activo = False Then Exit Function

            ' Only worker type SAB in company 003 and branch 043 gets the fixed 210; for every
            ' other worker AYDE is left untouched rather than set to 0.
            If mTrab.TipoTrabajador.Trim = "SAB" Then
                If mTrab.ClaveCompania.Trim = "003" And mTrab.ClaveSucursal.Trim = "043" Then
                    lConceptos("AYDE").Total = 210
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Both totals are reset first because the loop only adds to them.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS


                ' PERC sums every type-P concept with Totaliza set, reading current totals, so
                ' every perception must be computed before this runs.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If

                ' NOGR is a separate sum of type-P concepts of class AJUSTE, whether they totalize
                ' or not, so one concept can count in both PERC and NOGR.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
