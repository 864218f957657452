' Payroll calculation methods for a partial class implementing I_FORMULARIO. Every method takes a
' worker, a period and the concept collection, reads other concepts' totals by key, and writes its
' results back into concepts of that same collection; nothing useful is returned. Rates and
' factors come from the global gPARAMS02 object and the tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION. The provisions read day concepts (DAUS, DINCAP, DNOM, SEPD, DPEND), so those
' must already be filled, and c_CHEQ_NOMINA_ELECTRONICA2_ reads PERC and DEDU, so the percepciones
' and deducciones sums must run before it.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

#Region " PROPIEDADES "

#End Region
    '
    '-----------------------------------------------------------------------
    '       PROVISIONES
    '-----------------------------------------------------------------------

    '       PROVISION IMSS
    '-----------------------------------------------------------------------
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim Periodo As CLS_PERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim ctrt As CLS_TRABAJADORc
            Dim FilasP() As DataRow
            Dim dr As DataRow
            Dim Uma As Double
            Dim LimiteInferior As Double
            Dim LimiteSuperior As Double
            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim Riesgo As Double
            Dim IVP As Double
            Dim GUARD As Double
            Dim IVST As Double
            Dim DiasMes As Integer
            Dim AplicaSubsidio As Integer
            Dim AgregaConfianza As Integer
            Dim DiasIncapacidades As Integer
            Dim IMSSP1 As Double
            Dim IMSSP2 As Double
            Dim IMSSP3 As Double
            Dim IMSSP4 As Double
            Dim IMSSP5 As Double
            Dim IMSSP6 As Double
            Dim IMSSP7 As Double
            Dim IMSSP8 As Double
            Dim Retiro As Double
            Dim porsefondovejez As Double
            Dim APINF As Double

            Periodo = mPERIODO
            Conceptos = mCONCEPTOS
            ctrt = mTRABAJADOR

            ' The base is the daily UMA when the PIMSP concept has AplicaUma "SI", otherwise the
            ' minimum wage parameter; IIf evaluates both parameters either way.
            Uma = IIf(Conceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' With Uma 100 the two thresholds are 2500 and 300: salaries at or above
            ' LimiteInferior get IMSSP6 and the CV quota capped at Uma * IVST, and only the part
            ' of the salary above LimiteSuperior is charged in IMSSP2.
            LimiteInferior = Uma * 25
            LimiteSuperior = Uma * 3

            ' A category starting with "S" adds one paid day to every day count below; an empty
            ' category gives an empty first character and so adds nothing.
            AplicaSubsidio = IIf(Mid(Periodo.Categoria, 1, 1) = "S", 1, 0)

            DiasMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            ' AgregaConfianza is held at 0 in this method, so every term that adds it gets nothing
            ' from it, unlike the INFONAVIT, aguinaldo, vacation and SAR provisions, which can set
            ' it to 1.
            AgregaConfianza = 0

            '
            FilasP = dbPORCIMSS.Select("FECHA<='" & Periodo.FechaFinal & "'", "FECHA DESC")
            ' The rate row is the newest one dated up to the period's end date, so
            ' recalculating an old period uses the rates then in force. With no row, every rate
            ' stays zero and so does every quota.
            If FilasP.Length > 0 Then
                ' cfp through ivst are converted directly, so a null in any of them raises an
                ' exception that ends the method in the Catch; retiro, cvp and APINF fall back to
                ' 0 when null.
                dr = FilasP(0)
                CFP = dr("cfp")
                CPP = dr("cpp")
                PDP = dr("pdp")
                CRPP = dr("crpp")
                IVP = dr("ivp")
                GUARD = dr("guard")
                IVST = dr("ivst")
                Retiro = IIf(Not IsDBNull(dr("retiro")), dr("retiro"), 0)
                porsefondovejez = IIf(Not IsDBNull(dr("cvp")), dr("cvp"), 0)
                APINF = IIf(Not IsDBNull(dr("APINF")), dr("APINF"), 0)
            End If

            ' CALCULO DE DIAS PAGADOS POR EL PATRON
            Dim DiasYaPagados As Integer = Conceptos("DAUS").Total - Conceptos("DINCAP").Total
            ' DiasYaPagados is DAUS minus DINCAP, so wherever the code subtracts DiasIncapacidades
            ' + DiasYaPagados it removes the whole DAUS total: DAUS 5 and DINCAP 2 give 3 paid
            ' days, and 2 + 3 = 5 days removed.
            DiasIncapacidades = Conceptos("DINCAP").Total

            ' The work-risk rate is taken from the first row for the worker's key; with no row the
            ' rate is 0 and IMSSP5 is 0.
            FilasP = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If FilasP.Length > 0 Then
                dr = FilasP(0)
                Riesgo = dr("RIESGO_TRABAJO")
            Else
                Riesgo = 0
            End If

            ' The fixed quota is charged on the Uma base, not on the salary. With Dias 15, subsidy
            ' 1 and 2 incapacity days the count is 14, so Uma 100 and CFP 20.4 give 100 * 14 *
            ' 0.204 = 285.6.
            IMSSP1 = Uma * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - DiasIncapacidades) * (CFP / 100)

            ' Only the excess counts: with Uma 100 the threshold is 300, so an integrated salary
            ' of 500 over 14 days at CPP 1.1 gives 200 * 14 * 0.011 = 30.8; at or below 300 the
            ' quota is 0.
            If mTRABAJADOR.SueldoIntegrado > LimiteSuperior Then
                IMSSP2 = (mTRABAJADOR.SueldoIntegrado - LimiteSuperior) * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - DiasIncapacidades) * (CPP / 100)
            Else
                IMSSP2 = 0
            End If


            ' IMSSP3 and IMSSP4 apply their rates to the full integrated salary over the same day
            ' count as IMSSP1, which removes only incapacity days.
            IMSSP3 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - DiasIncapacidades) * (PDP / 100)
            IMSSP4 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - DiasIncapacidades) * (CRPP / 100)


            ' From here on the day count removes the whole DAUS total: Dias 15, subsidy 1 and DAUS
            ' 5 leave 11 days.
            IMSSP5 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - (DiasIncapacidades + DiasYaPagados)) * (Riesgo / 100)

            If mTRABAJADOR.SueldoIntegrado >= LimiteInferior Then
                ' In the capped branch the base is Uma * IVST per day and AgregaConfianza is not
                ' added; below the threshold the integrated salary itself is the base.
                IMSSP6 = Uma * IVST * (Periodo.Dias + AplicaSubsidio - (DiasIncapacidades + DiasYaPagados)) * (IVP / 100)
            Else
                IMSSP6 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - (DiasIncapacidades + DiasYaPagados)) * (IVP / 100)
            End If

            IMSSP7 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - (DiasIncapacidades + DiasYaPagados)) * (GUARD / 100)

            Dim PorcImssVejezCesantia As Double
            Dim PorcImssRetiro As Double

            ' The CV quota follows the same cap rule as IMSSP6, while PorcImssRetiro counts days
            ' from DNOM + SEPD + DPEND instead of from the period's days.
            If mTRABAJADOR.SueldoIntegrado >= LimiteInferior Then
                PorcImssVejezCesantia = Uma * IVST * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - (DiasIncapacidades + DiasYaPagados)) * (porsefondovejez / 100)
                PorcImssRetiro = Uma * IVST * (Conceptos("DNOM").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + AgregaConfianza) * (APINF / 100)
            Else
                PorcImssVejezCesantia = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - (DiasIncapacidades + DiasYaPagados)) * (porsefondovejez / 100)
                PorcImssRetiro = mTRABAJADOR.SueldoIntegrado * (Conceptos("DNOM").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + AgregaConfianza) * (APINF / 100)
            End If

            '--------------------------------------------------------------
            '       SE ASIGNAN AL CONCEPTO
            '--------------------------------------------------------------
            Conceptos("PROIV").Total = IMSSP6
            ' PROIV and PROCV keep the IV and CV parts separately, and both are also included in
            ' the PIMSP sum below.
            Conceptos("PROCV").Total = PorcImssVejezCesantia
            '--------------------------------------------------------------

            Conceptos("PIMSP").Total = IMSSP1 + IMSSP2 + IMSSP3 + IMSSP4 + IMSSP5 +
                                       IMSSP6 + IMSSP7 + PorcImssVejezCesantia
            ' COSO is accumulated with += and never reset in this method, so running it twice for
            ' the same worker and period counts the provision twice; COS1 is overwritten and keeps
            ' only this provision.
            Conceptos("COSO").Total += Conceptos("PIMSP").Total
            Conceptos("COS1").Total = Conceptos("PIMSP").Total


        Catch ex As Exception
            ' Any exception shows a message and ends the method; concepts already assigned keep
            ' their new values, and the rest keep whatever they held before.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function
    '
    '       PROVISION INFONAVIT
    '-----------------------------------------------------------------------
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim ctrt As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO

            Dim AplicaSubsidio As Integer
            Dim DiasMes As Integer
            Dim AgregaConfianza As Integer

            ctrt = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            AplicaSubsidio = IIf(Mid(Periodo.Categoria, 1, 1) = "S", 1, 0)
            DiasMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            AgregaConfianza = 0
            ' One extra day is added only when the month of FechaInicial has 31 days, the category
            ' starts with "Q", IsMesFin is set, the worker type starts with "C" and PagoConfianza
            ' is on. VB And evaluates every operand, so all of these are read even when an earlier
            ' test is false.
            If DiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And
                Mid(ctrt.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AgregaConfianza = 1
            End If
            '
            Dim PagoConDias As Integer = Conceptos("DAUS").Total

            ' The 5 percent rate is fixed here and the whole DAUS total is removed from the days:
            ' integrated salary 400, Dias 15, one extra day and DAUS 2 give 400 * 14 * 0.05 = 280.
            Conceptos("PINFP").Total = ctrt.SueldoIntegrado * (Periodo.Dias + AplicaSubsidio + AgregaConfianza - PagoConDias) * (5 / 100)

            ' This adds to the running COSO total like the other provisions, and COS2 keeps this
            ' amount alone.
            Conceptos("COSO").Total += Conceptos("PINFP").Total
            Conceptos("COS2").Total = Conceptos("PINFP").Total

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    '
    '       PROVISION AGUINALDO
    '-----------------------------------------------------------------------
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim ctrt As CLS_TRABAJADORc
            Dim Periodo As CLS_PERIODO
            Dim dr() As DataRow
            Dim Antiguedad As Integer
            Dim Dias As Integer

            Dim AguinaldoDiario As Double
            Dim DiasMes As Integer
            Dim AplicaSubsidio As Integer
            Dim AgregaConfianza As Integer

            Conceptos = mCONCEPTOS
            ctrt = mTRABAJADOR
            Periodo = mPERIODO

            AplicaSubsidio = IIf(Mid(Periodo.Categoria, 1, 1) = "S", 1, 0)
            DiasMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            AgregaConfianza = 0
            If DiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And
                Mid(ctrt.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AgregaConfianza = 1
            End If
            '
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            ' Completed years plus one select the row, so a worker in the first year looks up
            ' antiguedad 1; the row is matched on the text of that number.
            Antiguedad += 1


            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(Antiguedad) & "'")
            If dr.Length > 0 Then
                Dias = dr(0)("dias_aguinaldo")
                ' The aguinaldo days are prorated over 365 and applied to the paid-day concepts
                ' and the daily salary, not the integrated one: 15 days, DNOM 15 and SueldoDiario
                ' 300 give 15 / 365 * 15 * 300 = 184.93.
                AguinaldoDiario = Dias / 365 * (Conceptos("DNOM").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + AgregaConfianza) * mTRABAJADOR.SueldoDiario
            End If
            ' This runs outside the If, so when no row matches, AGUI is set to 0 and adds nothing
            ' to COSO.
            Conceptos("AGUI").Total = AguinaldoDiario
            Conceptos("COSO").Total += Conceptos("AGUI").Total
            Conceptos("COS3").Total = Conceptos("AGUI").Total


        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function
    '
    '       PROVISION VACACIONES
    '-----------------------------------------------------------------------
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim ctrt As CLS_TRABAJADORc
            Dim Periodo As CLS_PERIODO
            Dim dr() As DataRow
            Dim Antiguedad As Integer
            Dim Dias As Integer

            Dim VacacionesDiario As Double
            Dim DiasMes As Integer
            Dim AplicaSubsidio As Integer
            Dim AgregaConfianza As Integer

            Conceptos = mCONCEPTOS
            ctrt = mTRABAJADOR
            Periodo = mPERIODO

            AplicaSubsidio = IIf(Mid(Periodo.Categoria, 1, 1) = "S", 1, 0)
            DiasMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            AgregaConfianza = 0
            If DiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And
                Mid(ctrt.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AgregaConfianza = 1
            End If
            '
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            ' The seniority lookup matches the aguinaldo provision, but the row's dias_vacaciones
            ' is used instead.
            Antiguedad += 1

            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(Antiguedad) & "'")
            If dr.Length > 0 Then
                Dias = dr(0)("dias_vacaciones")
                VacacionesDiario = Dias / 365 * (Conceptos("DNOM").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total + AgregaConfianza) * mTRABAJADOR.SueldoDiario
            End If

            ' PVAC is only assigned; unlike the IMSS, INFONAVIT, aguinaldo and SAR provisions it
            ' adds nothing to COSO and has no COS slot.
            Conceptos("PVAC").Total = VacacionesDiario

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function
    '
    '       PROVISION SAR
    '-----------------------------------------------------------------------
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim ctrt As CLS_TRABAJADORc
            Dim Periodo As CLS_PERIODO

            Dim DiasMes As Integer
            Dim AgregaConfianza As Integer
            Dim Sar As Double
            Dim dau As Integer

            Conceptos = mCONCEPTOS
            ctrt = mTRABAJADOR
            Periodo = mPERIODO

            DiasMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            AgregaConfianza = 0
            If DiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And
                Mid(ctrt.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AgregaConfianza = 1
            End If

            ' There is no subsidy day here, and the 2 percent rate is fixed: integrated salary
            ' 400, Dias 15 and DAUS 0 give 400 * 15 * 0.02 = 120.
            dau = Conceptos("DAUS").Total
            Sar = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + AgregaConfianza - dau) * (2 / 100)
            Conceptos("SAR").Total = Sar
            '
            Conceptos("COSO").Total += Conceptos("SAR").Total
            ' This adds to COSO like the other provisions, and COS4 holds the SAR amount alone.
            Conceptos("COS4").Total = Conceptos("SAR").Total


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function
    '
    '-----------------------------------------------------------------------
    '       DETERMINANTES
    '-----------------------------------------------------------------------
    '
    Public Function c_FPEN_FONDO_PENSION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim ctrt As CLS_TRABAJADORc
            Dim Periodo As CLS_PERIODO
            Dim MontoExento As Double
            Dim SueldoPeriodo As Double

            Conceptos = mCONCEPTOS
            ctrt = mTRABAJADOR
            Periodo = mPERIODO
            '
            If ctrt.EsPagadora = False Then
                ' For workers whose EsPagadora is false the method returns at once and leaves
                ' FPEN, ASIM and EXFP as they were.
                Exit Function
            End If

            ' FONDO DE PENSION
            '-------------------------------------------------------------------------
            MontoExento = gPARAMS02.UMA_Diario * 30.4 * 15
            ' The monthly exempt amount is UMA * 30.4 * 15, split evenly over the period's
            ' sequences in the month: UMA 100 gives 45600, or 22800 with two sequences.
            MontoExento /= Periodo.SecuenciasMes

            SueldoPeriodo = ctrt.SueldoMensual / Periodo.SecuenciasMes

            Dim SalarioGravadoPeriodo As Double = Conceptos("01").Total + Conceptos("02").Total

            '
            If Conceptos("FPEN").Capturado Then
                ' A captured FPEN value replaces the calculation, and ASIM is not touched in that
                ' case.
                Conceptos("FPEN").Total = Conceptos("FPEN").Cap1
            Else
                ' The remainder is the period's share of monthly salary less concepts 01 and 02.
                ' With 30000 and 5000 the remainder is 25000, above an exempt amount of 22800, so
                ' FPEN gets 22800 and ASIM 2200; in the other branch ASIM is not assigned.
                If SueldoPeriodo - SalarioGravadoPeriodo <= MontoExento Then
                    Conceptos("FPEN").Total = SueldoPeriodo - SalarioGravadoPeriodo
                Else
                    Conceptos("FPEN").Total = MontoExento
                    Conceptos("ASIM").Total = SueldoPeriodo - SalarioGravadoPeriodo - MontoExento
                End If
            End If

            ' Only a positive FPEN is marked exempt and copied to EXFP, so a negative remainder
            ' leaves both unchanged.
            If Conceptos("FPEN").Total > 0 Then
                Conceptos("FPEN").Exento = Conceptos("FPEN").Total
                Conceptos("EXFP").Total = Conceptos("FPEN").Total
            End If


        Catch ex As Exception
            MessageBox.Show("c_FPEN_FONDO_PENSION_ : " & ex.Message)
        End Try
    End Function
    '
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            '
            Dim AplicaSubsidio As Integer
            Dim Antiguedad As Integer
            Dim dr() As DataRow
            Dim Dias As Integer
            Dim PorcentajePrima As Double
            Dim propv As Double

            Conceptos = mCONCEPTOS
            '
            ' PROVISION PRIMA VACACIONAL
            '----------------------------------------------------------------

            AplicaSubsidio = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            Antiguedad += 1
            '
            ' PROVISION DE PRIMA VACACIONAL.
            '
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(Antiguedad) & "'")
            If dr.Length > 0 Then
                Dias = dr(0)("dias_vacaciones")
                PorcentajePrima = dr(0)("porcentaje_prima")
                ' Unlike the vacation provision, no extra day is added, and the result is scaled
                ' by the row's premium percentage: 12 days, DNOM 15, SueldoDiario 300 and 25
                ' percent give 12 / 365 * 15 * 300 * 0.25 = 36.99.
                propv = Dias / 365 * (Conceptos("DNOM").Total + Conceptos("SEPD").Total + Conceptos("DPEND").Total) *
                    mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)
            End If
            Conceptos("PROPV").Total = propv


            Exit Function


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function
    '
    '-----------------------------------------------------------------------
    '       ACUMULADOR DE CONTROL
    '-----------------------------------------------------------------------
    '
    ' 2 % SOBRE NOMINA
    '-----------------------------------------------------------------------
    '
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO
            Dim clv As String

            ' The three accumulators are zeroed before the loop so a recalculation does not add on
            ' top of earlier results.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each c In mCONCEPTOS
                ' Only a trailing comma is added to the key, so it matches wherever it ends a
                ' listed entry; for example "1," is found inside "01,". InStr returns a position,
                ' and any nonzero position counts as true.
                clv = c.Clave.Trim & ","
                '
                ' 2 % SOBRE NOMINA
                '---------------------------------------------------
                If InStr(gPARAMS02.Conceptos2pSn, clv) And c.TipoConcepto.Trim = "P" And
                    c.Total <> 0 And c.Totaliza = True Then
                    ' Each qualifying percepcion adds its amount times the configured rate to 2%SN
                    ' and its plain amount to B2%N; negative totals also qualify, since the test
                    ' is only for nonzero.
                    mCONCEPTOS("2%SN").Total += c.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += c.Total
                End If

                ' BASE IETU
                '---------------------------------------------------
                If InStr("," & gPARAMS02.ConceptosIETU & ",", "," & c.Clave.Trim & ",") Then
                    ' The IETU list is matched as whole comma-separated keys. Type, sign and
                    ' Totaliza are not checked.
                    mCONCEPTOS("BIETU").Total += c.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function
    '
    '       PERCEPCIONES
    '-----------------------------------------------------------------------
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO

            ' Both sums are zeroed first so that a rerun starts from zero.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            '
            For Each c In mCONCEPTOS
                '
                ' SUMA DE PERCCIONES
                '---------------------------------------------------
                If c.TipoConcepto.Trim = "P" And c.Totaliza Then
                    mCONCEPTOS("PERC").Total += c.Total
                End If
                '
                ' NO GRAVADO
                '---------------------------------------------------
                If c.TipoConcepto.Trim = "P" And c.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += c.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function
    '
    '       DEDUCCIONES
    '-----------------------------------------------------------------------
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO

            ' The sum includes every concept of type "D" with Totaliza set, whatever its sign.
            mCONCEPTOS("DEDU").Total = 0

            For Each c In mCONCEPTOS
                If (c.TipoConcepto.Trim = "D") And (c.Totaliza = True) Then
                    mCONCEPTOS("DEDU").Total += c.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function
    '
    '       SOBREGIROS Y CLASIFICACION DEL CHEQUE
    '-----------------------------------------------------------------------
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim ctrt As CLS_TRABAJADORc
            Dim Periodo As CLS_PERIODO
            '
            Dim TotPerc As Double
            Dim SdoCero As Integer
            Dim SdN As Double

            Conceptos = mCONCEPTOS
            ctrt = mTRABAJADOR
            Periodo = mPERIODO
            '
            TotPerc = Conceptos("PERC").Total - Conceptos("DEDU").Total
            '
            ' CREA EL SOBREGIRO SI CORRESPONDE
            '--------------------------------------------------------------------------
            Dim TotalNeto As Double = TotPerc
            ' A sobregiro is created only when there are deductions; with DEDU at 0, SGIRO keeps
            ' its previous value unless it was captured.
            If Conceptos("DEDU").Total <> 0 Then

                SdoCero = CLS_CONCEPTO.CreaSobreGiro(ctrt.Clave.Trim,
                                                     Periodo.SecuenciaActual,
                                                     TotalNeto, Periodo.Clave.Trim)

                ' A negative TotalNeto after the call becomes a positive SGIRO: PERC 1000 and DEDU
                ' 1200 give -200, so SGIRO is 200.
                If TotalNeto < 0 Then
                    SdN = TotalNeto * -1
                    Conceptos("SGIRO").Total = SdN
                Else
                    Conceptos("SGIRO").Total = 0
                End If

            End If
            '
            ' ASIGNA VALORES
            '-----------------------------------------------------------------------------
            If Conceptos("SGIRO").Capturado Then
                ' A captured SGIRO replaces the computed one, but the payment concepts below still
                ' use TotalNeto, not SGIRO.
                Conceptos("SGIRO").Total = Conceptos("SGIRO").Cap1
            End If
            ' All three payment concepts are zeroed first so that at most one holds the net
            ' amount; a TipoPago other than TARJETA, CHEQUE or EFECTIVO, in any letter case,
            ' leaves all three at 0.
            Conceptos("CHEQ").Total = 0
            Conceptos("TOTA").Total = 0
            Conceptos("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                Conceptos("TARJ").Total = TotalNeto

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Conceptos("CHEQ").Total = TotalNeto

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Conceptos("TOTA").Total = TotalNeto
            End If


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    '
    '       NO CALCULADO EN EL INCAPACITADO
    '----------------------------------------------------------------------
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only the three payment concepts are zeroed, so no net amount is paid while every
            ' other total stays as calculated.
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#Region " TABLAS DE CALCULO "

#End Region

End Class
