' Computes payroll concept values for one worker in one period and writes them into the shared
' concepts collection, keyed by codes such as DNOM, DVIG, DAUS and PIMSP. Each function reads
' totals that earlier functions stored there, so the call order matters: DVIG needs DVAC; SEPD
' needs DVIG and DNOM; the IMSS and INFONAVIT provisions need DAUS and DINCAP; the bonus and
' vacation provisions need DNOM and DPEND. SEPD and the DAUS function both write DAUS, so the one
' called later wins. Global parameters in gPARAMS02 and the lookup tables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION supply rates and day counts. Every function catches its
' own exceptions and shows a message box, and any totals written before the error stay in the
' collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CONSTANTES_BD
Imports LORVAVEX.MINETRA.GLOBAL.OBJETOS
Imports System.Math
Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region "Formulas de Calculo"


    ''' <summary>
    ''' Adds to the current total of concept 49 rather than resetting it, so 49 must start at zero
    ''' for the sum to be correct. The cap is the minimum wage for this worker and period times the
    ''' days paid.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cKey As String
            Dim bCont As Boolean

            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO

            Dim mDiasBase As Integer
            Dim mSalarioMinimo, mSalarioMultiplicado As Double

            mCon = mCONCEPTOS
            ' Days base is DNOM plus DPEND. CInt rounds half to even, so 14.5 becomes 14 and 15.5
            ' becomes 16.
            mDiasBase = CInt(mCon("DNOM").Total + mCon("DPEND").Total)
            mSalarioMinimo = GetSalarioMinimo_(mT, mP)
            mSalarioMultiplicado = mSalarioMinimo * mDiasBase
            ' The cap is truncated to whole units, for example 248.93 × 15 = 3733.95, which gives
            ' 3733.
            mSalarioMultiplicado = Decimal.Truncate(mSalarioMultiplicado)


            For Each oconcepto As CLS_CONCEPTO In mCONCEPTOS
                cKey = oconcepto.Clave.Trim() + ","

                ' The key and the list, its spaces dropped, are wrapped in commas, so only a whole
                ' entry matches. InStr returns 0 when the key is absent, so the
                ' And is nonzero only when the key is listed and the type is "P".
                bCont = InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & cKey) _
                       And oconcepto.TipoConcepto.Trim() = "P"

                If bCont Then
                    mCon("49").Total = mCon("49").Total + oconcepto.Total
                End If
            Next
            ' EX49 is the final 49 total, capped at the minimum wage times the days.
            mCon("EX49").Total = mCon("49").Total
            ' Only EX49 is capped and concept 49 keeps the full sum. For example, 49 = 5000 with a
            ' cap of 3733 leaves EX49 at 3733.
            If mCon("EX49").Total > mSalarioMultiplicado Then mCon("EX49").Total = mSalarioMultiplicado
        Catch ex As Exception
            ' On an exception, whatever was already added to 49 stays, and EX49 may keep its
            ' earlier value.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function 'OK


    ''' <summary>
    ''' Sets the vacation days concept DVAC, which the worked-days function subtracts later, so this
    ''' must run first.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim iDiasVacaciones As Integer = 0
        Try
            '*Valor Base del Pago de Vacaciones
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO

            mCon = mCONCEPTOS

            ' A captured DVAC is applied only when Cap1 is nonzero. A captured zero leaves Total
            ' at whatever it already held.
            If mCon("DVAC").Capturado Then
                If mCon("DVAC").Cap1 <> 0 Then
                    mCon("DVAC").Total = mCon("DVAC").Cap1
                End If

            Else
                iDiasVacaciones = mT.DiasVacaciones
                ' A worker value of zero or less also leaves the DVAC Total unchanged rather than
                ' setting it to zero.
                If iDiasVacaciones > 0 Then
                    mCon("DVAC").Total = iDiasVacaciones
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Derives the paid days concept DVIG, which the seventh-day function divides later.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim iDT As Double = 0
        Dim iDF As Double = 0
        Try
            '*Valor Base del Pago De Dias trabajados
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO

            mCon = mCONCEPTOS

            If mCon("DVIG").Capturado Then
                ' Unlike DVAC, a captured DVIG takes Cap1 even when it is zero.
                mCon("DVIG").Total = mCon("DVIG").Cap1

            Else

                ' Days already covered by DVAC, DIASC and DPXP are subtracted from the worker's
                ' worked days, so DVAC must be computed before this.
                iDT = mCon("DVAC").Total + mCon("DIASC").Total + mCon("DPXP").Total
                ' This absence sum is used only for the 15-day override below and is never
                ' subtracted from DVIG.
                iDF = (mCon("DIASF").Total + mCon("DIASO").Total + mCon("DIASP").Total + mCon("DIASR").Total + _
                       mCon("DIASS").Total)

                mCon("DVIG").Total = mT.DiasTrabajados - iDT

                ' When PagoVigencia is "NO" in a period whose category starts with "Q" and 15 or
                ' more absence days were summed, DVIG is forced to 15, replacing the subtraction
                ' result.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(mP.Categoria, 1, 1) = "Q" And iDF >= 15 Then
                        mCon("DVIG").Total = 15
                    End If
                End If

                ' Negative results are clamped. For example, 10 worked days minus 12 covered days
                ' gives -2, which is stored as 0.
                If mCon("DVIG").Total < 0 Then
                    mCon("DVIG").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try


    End Function '***VBFUNCTION***

    ''' <summary>
    ''' Writes SEPD and also DAUS, so calling the absence-days function afterwards overwrites the
    ''' DAUS set here.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iValor As Integer = 0
        Dim vlDenC As Object
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO

            mCon = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                vlDenC = mCon("DNOM").Total / 6
            Else
                vlDenC = mCon("DVIG").Total / 6
            End If

            ' Cap1 holds the DNOM-based share and Total the DVIG-based share. For example, DVIG =
            ' 12 gives a Total of 2.
            mCon("SEPD").Cap1 = mCon("DNOM").Total / 6
            mCon("SEPD").Total = mCon("DVIG").Total / 6

            ' In a seven-day period both SEPD values are zeroed, whatever the division produced.
            If mP.Dias = 7 Then
                mCon("SEPD").Cap1 = 0
                mCon("SEPD").Total = 0
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' When PagoVigencia is "NO", DAUS is the sum of eight absence concepts, DINCAP
                ' among them, so those must be computed first. Otherwise DAUS is fixed at 7.
                mCon("DAUS").Total = mCon("DIASF").Total + mCon("DINCAP").Total + mCon("DIASM").Total + mCon("DIAST").Total _
                                    + mCon("DIASO").Total + mCon("DIASP").Total + mCon("DIASR").Total + mCon("DIASS").Total
            Else
                mCon("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1 counts as captured even when the Capturado flag is off. Otherwise the
    ''' worker's absence days are used.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCon As CLS_COLLECTION_CONCEPTOS

            mCon = mCONCEPTOS

            If mCon("DAUS").Cap1 <> 0 Or mCon("DAUS").Capturado Then
                mCon("DAUS").Total = mCon("DAUS").Cap1
            Else
                mCon("DAUS").Total = mT.DiasAusentismo
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try


    End Function 'OK

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose dates fall within the period, with both
    ''' ends included. Each row counts as one day.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim dt As DataTable
            Dim mP As CLS_PERIODO = mPERIODO

            mCon = mCONCEPTOS
            Dim DiasIncapacidad As Integer = 0

            dt = mT.GetAusentismos()
            If Not dt Is Nothing Then
                ' Dates are written as #MM/dd/yyyy# literals, the form DataTable filter
                ' expressions use for dates.
                Dim SqlExpr As String = "(fecha_ausentismo>=#" & Format(mP.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mP.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                Dim rows As DataRow()
                rows = dt.Select(SqlExpr)
                DiasIncapacidad = rows.Length
            End If

            ' If the worker has no absence table, the count stays 0 and DPE is set to 0.
            mCon("DPE").Total = DiasIncapacidad

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try


    End Function 'OK

    ''' <summary>
    ''' Copies the worker's rest days into DDESC without any captured override.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '********************************************************************
        '        CALCULO PARA EL CONCEPTO VENTAS :DIAS_DESCANSO         
        '********************************************************************

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mC("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try


    End Function

    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '*************************************************************************************
        '                CALCULO PARA EL CONCEPTO MENSUALIZADO :DIAS_INCAPACIDAD                 
        '*************************************************************************************

        '*LOGICA PARA DETERMINAR LOS DIAS INCAPACIDAD


        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '*Valor Base del Pago
            If mC("DINCAP").Cap1 <> 0 Or mC("DINCAP").Capturado Then
                mC("DINCAP").Total = mC("DINCAP").Cap1
            Else
                mC("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision from several rate-times-days parts and writes their sum
    ''' to PIMSP. Two of the parts are also stored on their own in PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTT As CLS_TRABAJADORc = mTRABAJADOR

            Dim DIASPRISS As Double
            Dim PROCVAC As Double
            Dim PROIDV As Double
            Dim v_dr As DataRow() 'Busco el registro de calculo de Cuota Patronal
            Dim dr As DataRow
            Dim PRIED As Double
            Dim PPIED As Double
            Dim PEGDIN As Double
            Dim PGASMED As Double
            Dim PGM As Double
            Dim PGSMP As Double
            Dim PG As Double
            Dim PIV As Double
            Dim PRIV As Double
            Dim PPRIV As Double
            Dim PPRIG As Double
            Dim PYPS As Double
            Dim RiesgoTrabajo As Double
            Dim PRTRAB As Double
            Dim PRT As Double
            Dim PRETIRO As Double
            Dim DiasFaltas As Integer
            Dim DiasIncapacidadF As Integer
            Dim DiasDelMes As Integer
            Dim SMDF3 As Double
            Dim SMDF25 As Double
            Dim SalarioMinimoDF As Double
            Dim PPIV2 As Double

            SalarioMinimoDF = gPARAMS02.SalarioMinimoDf

            ' Thresholds for the salary-dependent branches, for example a minimum of 100 gives 300
            ' and 2500.
            SMDF25 = SalarioMinimoDF * 25
            SMDF3 = SalarioMinimoDF * 3

            DiasDelMes = Date.DaysInMonth(Year(mT.FechaInicial), Month(mT.FechaInicial))
            ' DiasIncap2 stays 0 in this function, so adding it changes none of the day counts
            ' below.
            Dim DiasIncap2 As Integer = 0

            '*VALORES EN LA BASE DE DATOS PORCENTAJES *'
            v_dr = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
            ' The rows are filtered to dates on or before now and sorted newest first, so row 0
            ' holds the rates currently in force. With no row, every rate stays 0.
            If v_dr.Length > 0 Then
                dr = v_dr(0)
                PRIED = dr("cfp")
                PPIED = dr("cpp")
                PYPS = dr("pdp")
                PGASMED = dr("crpp")
                PIV = dr("ivp")
                PPRIV = dr("guard")
                PPIV2 = dr("ivst")
                PRETIRO = IIf(Not IsDBNull(dr("retiro")), dr("retiro"), 0)
                PPRIG = IIf(Not IsDBNull(dr("cvp")), dr("cvp"), 0)
                PRT = IIf(Not IsDBNull(dr("APINF")), dr("APINF"), 0)
            End If

            ' Absences other than incapacity, for example DAUS 3 and DINCAP 1 give 2 absence days.
            ' Both totals must already be computed.
            DiasFaltas = mC("DAUS").Total - mC("DINCAP").Total
            DiasIncapacidadF = mC("DINCAP").Total


            ' The work-risk rate comes from the worker's employer registry row. With no row it is
            ' 0, so the work-risk part is 0.
            v_dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If v_dr.Length > 0 Then
                dr = v_dr(0)
                RiesgoTrabajo = CDbl(dr("RIESGO_TRABAJO"))
            Else
                RiesgoTrabajo = 0
            End If
            '****************************************************************************************************************
            'ENFERMEDAD GENERAL EN ESPECIE (CUOTA PATRONAL)
            '****************************************************************************************************************
            DIASPRISS = SalarioMinimoDF * _
                        (mT.Dias + DiasIncap2 - DiasIncapacidadF) * (PRIED / 100)


            '******************************
            'ENFERMEDAD GENERAL EN DINERO  *
            '****************************************************************************************************************
            If mTRABAJADOR.SueldoIntegrado > SMDF3 Then
                ' Only salary above three minimums is charged. For example, a salary of 400 over
                ' 300, with 15 days less 1 of incapacity and a rate of 1.1, gives 100 × 14 × 0.011
                ' = 15.4.
                PEGDIN = (mTRABAJADOR.SueldoIntegrado - SMDF3) * _
                       (mT.Dias + DiasIncap2 - DiasIncapacidadF) * (PPIED / 100)
            Else
                PEGDIN = 0
            End If

            '*******************************
            ' ENFERMEDAD GENERAL DM1 Y DM2 *
            '****************************************************************************************************************
            PGSMP = mTRABAJADOR.SueldoIntegrado * _
                   (mT.Dias + DiasIncap2 - DiasIncapacidadF) * (PYPS / 100)


            '*************
            ' GASTO MEDICO
            '****************************************************************************************************************
            PGM = mTRABAJADOR.SueldoIntegrado * _
                   (mT.Dias + DiasIncap2 - DiasIncapacidadF) * (PGASMED / 100)

            '*******************************
            'RIESGO DE TRABAJO *
            '****************************************************************************************************************
            PRTRAB = mTRABAJADOR.SueldoIntegrado * _
                            (mT.Dias + DiasIncap2 - (DiasIncapacidadF + DiasFaltas)) * (RiesgoTrabajo / 100)

            '*******************************
            'INVALIDA Y VIDA *
            '****************************************************************************************************************
            If mTRABAJADOR.SueldoIntegrado >= SMDF25 Then
                ' At or above 25 minimums the base becomes the minimum times PPIV2 instead of the
                ' salary. The day count subtracts both incapacity and other absences.
                PRIV = SalarioMinimoDF * PPIV2 * (mT.Dias - (DiasIncapacidadF + DiasFaltas)) * (PIV / 100)
            Else
                ' Below the threshold the worker's integrated salary is the base, with the same
                ' net day count.
                PRIV = mTRABAJADOR.SueldoIntegrado * (mT.Dias + DiasIncap2 - (DiasIncapacidadF + DiasFaltas)) * (PIV / 100)
            End If
            '****************************************************************************************************************

            '*******************************
            'GUARDERIAS EN PRESTACIONES *
            '****************************************************************************************************************

            PG = mTRABAJADOR.SueldoIntegrado * (mT.Dias + DiasIncap2 - (DiasIncapacidadF + DiasFaltas)) * (PPRIV / 100)

            ' The same 25-minimum switch chooses the base for PROCVAC, using the rate read from
            ' column cvp.
            If mTRABAJADOR.SueldoIntegrado >= SMDF25 Then
                PROCVAC = SalarioMinimoDF * PPIV2 * (mT.Dias + DiasIncap2 - (DiasIncapacidadF + DiasFaltas)) * (PPRIG / 100)
                PROIDV = (mC("DNOM").Total + mC("DPEND").Total + DiasIncap2) * SalarioMinimoDF * PPIV2 * (PRT / 100)
            Else
                PROCVAC = mTRABAJADOR.SueldoIntegrado * (mT.Dias + DiasIncap2 - (DiasIncapacidadF + DiasFaltas)) * (PPRIG / 100)
                PROIDV = (mC("DNOM").Total + mC("DPEND").Total + DiasIncap2) * mTRABAJADOR.SueldoIntegrado * (PRT / 100)
            End If

            '****************************************************************************************************************
            '****************************************
            mC("PROIV").Total = PRIV
            mC("PROCV").Total = PROCVAC
            ' PIMSP adds the employer parts, with PRIV and PROCVAC counted here as well as being
            ' stored in PROIV and PROCV.
            mC("PIMSP").Total = DIASPRISS + PEGDIN + PGSMP + PGM + PRTRAB + PRIV + PG + PROCVAC
            '******************************************

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try


    End Function ''OK
    ''' <summary>
    ''' INFONAVIT provision: integrated salary times net days times a fixed rate.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_PERIODO = mPERIODO
            Dim mTT As CLS_TRABAJADORc = mTRABAJADOR
            Dim DiasFaltas As Integer
            Dim DiasIncapacidadF As Integer
            Dim PINFO As Double
            Dim PorcentajeINFO As Double
            Dim BanderaIncMensual As Integer

            ' This variable holds the number of days in the period's starting month, and only the
            ' value 31 matters below.
            DiasIncapacidadF = Date.DaysInMonth(Year(mT.FechaInicial), Month(mT.FechaInicial))
            ' The flag adds one day when the month has 31 days, the category starts with "Q", the
            ' period ends the month, the worker type starts with "C", and PagoConfianza is set.
            BanderaIncMensual = 0
            '*Incremento Salarial Extraordinario*
            If DiasIncapacidadF = 31 And Mid(mT.Categoria, 1, 1) = "Q" And mT.IsMesFin And Mid(mTT.TipoTrabajador.Trim(), 1, 1) = "C" _
             And gPARAMS02.PagoConfianza Then BanderaIncMensual = 1
            '*************************************

            DiasFaltas = mC("DAUS").Total

            PorcentajeINFO = 0.05
            '*****************************************************************************************************************

            PINFO = mTT.SueldoIntegrado * (mT.Dias + BanderaIncMensual - DiasFaltas) * PorcentajeINFO
            ' Example: 400 × (15 + 1 − 2) × 0.05 = 280.
            mC("PINFP").Total = PINFO

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Accrues the year-end bonus for the days paid, using a per-worker-type, per-seniority day
    ''' count from dbTIPOSINTEGRACION.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'PROVISION AGUINALDO (CALCULA LO ACUMULADO).
        '************************************************
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim AgUi As Double
            ' Seniority is the number of completed years of service plus one. A hire on Dec 31
            ' gives 1 until the following Dec 31.
            Dim Dias_Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim r() As DataRow
            Dim dr As DataRow
            Dim DiasAguinaldo As Integer

            ' The seniority value is compared as a quoted string, so the table column must hold
            ' the same text form of the number.
            r = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dias_Antiguedad & "'")
            If r.Length > 0 Then
                dr = r(0)
                DiasAguinaldo = CInt(dr("dias_aguinaldo"))
                ' Example: 15 bonus days, 15 paid days and a daily salary of 200 give 15 / 365 ×
                ' 15 × 200 = 123.29.
                AgUi = DiasAguinaldo / 365 * (mC("DNOM").Total + mC("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            ' With no matching row, AgUi stays 0 and PROAG is set to 0.
            mC("PROAG").Total = AgUi
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try


    End Function 'OK
    ''' <summary>
    ''' Same as PROAG, but the 31-day month flag adds one paid day, and the result goes to AGUI.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'PROVISION AGUINALDO
        '******************************************
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_PERIODO = mPERIODO
            Dim mTT As CLS_TRABAJADORc = mTRABAJADOR
            Dim DiasDelMes As Integer
            Dim BanderaIncMensual As Integer
            Dim AgUi As Double
            Dim Dias_Antiguedad As Integer
            Dim DiasAguinaldo As Integer

            DiasDelMes = Date.DaysInMonth(Year(mT.FechaInicial), Month(mT.FechaInicial))
            BanderaIncMensual = 0
            '*Incremento Salarial Extraordinario*
            If DiasDelMes = 31 And Mid(mT.Categoria, 1, 1) = "Q" And mT.IsMesFin And Mid(mTT.TipoTrabajador.Trim(), 1, 1) = "C" _
                 And gPARAMS02.PagoConfianza Then BanderaIncMensual = 1
            '*************************************

            Dias_Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim r() As DataRow
            Dim dr As DataRow

            r = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dias_Antiguedad & "'")
            If r.Length > 0 Then
                dr = r(0)
                DiasAguinaldo = CInt(dr("dias_aguinaldo"))
                ' With the flag set, the example of 15 bonus days, 15 paid days and a salary of
                ' 200 becomes 15 / 365 × 16 × 200 = 131.51.
                AgUi = DiasAguinaldo / 365 * (mC("DNOM").Total + mC("DPEND").Total + BanderaIncMensual) * mTRABAJADOR.SueldoDiario
            End If


            mC("AGUI").Total = AgUi

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try


    End Function 'OK

    ''' <summary>
    ''' Vacation accrual that follows the AGUI pattern but uses the dias_vacaciones column. The
    ''' 31-day flag adds one day here too.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************
        'CALCULO VACACIONES ACUMULADAS.
        '*********************************************
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_PERIODO = mPERIODO
            Dim mTT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDiasDelMes As Integer
            Dim BanderaIncMensual As Integer
            Dim Vacaciones As Double
            Dim Dias_Antiguedad As Integer

            Dim r() As DataRow
            Dim dr As DataRow
            Dim DiasVacaciones As Integer

            mDiasDelMes = Date.DaysInMonth(Year(mT.FechaInicial), Month(mT.FechaInicial))
            BanderaIncMensual = 0
            '*Incremento Salarial Extraordinario*
            If mDiasDelMes = 31 And Mid(mT.Categoria, 1, 1) = "Q" And mT.IsMesFin And Mid(mTT.TipoTrabajador.Trim(), 1, 1) = "C" _
             And gPARAMS02.PagoConfianza Then BanderaIncMensual = 1
            '*************************************

            Dias_Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            r = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dias_Antiguedad & "'")
            If r.Length > 0 Then
                dr = r(0)
                DiasVacaciones = CInt(dr("dias_vacaciones"))
                Vacaciones = DiasVacaciones / 365 * (mC("DNOM").Total + mC("DPEND").Total + BanderaIncMensual) * mTRABAJADOR.SueldoDiario
            End If

            ' With no matching seniority row, PVAC is set to 0.
            mC("PVAC").Total = Vacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function 'OK
    ''' <summary>
    ''' Vacation premium accrual: the vacation accrual without the extra flag day, scaled by the
    ''' premium percentage from the same table row.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************
        ' PROVISION PRIMA VACACIONAL
        '******************************************
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Dias_Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim PROPV As Double
            Dim r() As DataRow
            Dim dr As DataRow
            Dim DiasVacaciones As Integer
            Dim PrimaVacaciones As Double

            r = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dias_Antiguedad & "'")
            If r.Length > 0 Then
                dr = r(0)
                DiasVacaciones = CInt(dr("dias_vacaciones"))
                PrimaVacaciones = CDbl(dr("porcentaje_prima"))
                ' Example: 12 vacation days, 15 paid days, a salary of 200 and a 25 percent
                ' premium give 12 / 365 × 15 × 200 × 0.25 = 24.66.
                PROPV = DiasVacaciones / 365 * (mC("DNOM").Total + mC("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PrimaVacaciones / 100)
            End If
            mC("PROPV").Total = PROPV

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try


    End Function 'OK
#End Region


End Class ' END CLASS DEFINITION CLS_CRYSTAL_VTA
