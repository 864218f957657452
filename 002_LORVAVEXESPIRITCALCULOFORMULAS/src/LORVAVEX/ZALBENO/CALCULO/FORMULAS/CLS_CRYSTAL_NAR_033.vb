' Payroll deduction formulas for one worker and period: each function reads and writes the Total
' (and sometimes Exento/Gravado) of entries in a concept collection keyed by code strings such as
' "52", "53" or "56". A concept flagged Capturado takes its manually entered Cap value instead of
' the formula. Several functions share results through that collection, so call order matters:
' d_52_Imss fills "52A" and adds to "DNOM", d_53_VALES_DESPENSA_ fills "45", d_53D_VALES_DESPENSA_
' reads "53", d_55_PENSION_ALIMENTICIA_ reads "52", and d_56_CreditoInfonavit reads "DNOM". Every
' function catches its own exceptions and shows them in a message box, so a failure leaves totals
' set before it unchanged.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO
    'd_52_Imss
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal operacion As String)
        ' Any exception in the body is shown and swallowed, so concept totals assigned before the
        ' failure keep their new values and the caller gets no signal.
        Try
            Dim m_Concepto As CLS_CONCEPTO
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            'Variables de % de Calculo
            Dim pctCuotaFija, pctExcedente, pctPrmDatDinero, pctGastosMed, pctInvVejez, pctCesantia, pctRiesgoTrabajo, pctGuarderias As Double
            ' Caps read from the rate table as multiples of salariominimo, used to limit the wage
            ' base for invalidity and cesantía.
            Dim TopeCesantiaVejez, TopeInvalidez As Integer
            Dim dias As DataRow()
            Dim dia As DataRow
            Dim salariominimo, integrado, EXCEDENTE As Double
            Dim a_ConceptoManual As Double                          'Monto del concepto que se captura manualmente
            Dim CuotaFija As Double                                 'Cuota fija sobre 1 smdf (Fijo del decreto).
            Dim PrestacionesDinero As Double                        'Prestaciones en dinero
            Dim GastosMedicos As Double                             'Gastos médicos
            Dim InvValidez, Cesantia As Double                      'Invalidez y Vida (Cesantia y Vida)
            ' Despite their names these two hold day counts, not amounts: RiesgoTrabajo multiplies
            ' the invalidity part and Guarderias the cesantía part.
            Dim RiesgoTrabajo, Guarderias As Integer
            Dim DiasTrabajador As Integer                           'Días que trabajó el trabajador y que afectan a la operación
            Dim DiasAusencias As Integer                            'Días ausencias
            Dim tDiasIncapacidad As Integer                         'Total de días de incapacidad en el periodo
            Dim DiasDefinitivoPrimaSeg As Integer
            Dim BaseCalculoCuotas As Double
            Dim diasdelmes As Integer               '30-Enero-2012
            Dim tDiasTrabajador As Integer          '30-Enero-2012
            Dim PresBaseDiasMes As Integer          '30-Enero-2012
            Dim PresBaseDiasPeriodo As Integer      '30-Enero-2012
            '------------------------------------------------------------------------------------
            'Inicializa variables locales
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            MANUALES = mANUALES
            ' Reference daily amount: UMA_Diario when concept 52 has AplicaUma "SI", otherwise the
            ' DF minimum wage; any other flag value, empty included, selects the minimum wage.
            salariominimo = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            BaseCalculoCuotas = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Days in the month of the period's start date, for example 31 for a period starting
            ' in January; only used for the extra trust-worker day check.
            diasdelmes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Monthly accumulated absences net of the DINCAP, DIASM and DIAST accumulations.
            tDiasIncapacidad = MANUALES.Item("DAUS").AcumuladoMensual
            tDiasIncapacidad = tDiasIncapacidad - (MANUALES.Item("DINCAP").AcumuladoMensual + MANUALES.Item("DIASM").AcumuladoMensual + MANUALES.Item("DIAST").AcumuladoMensual)
            ' The first 7 net monthly absence days are ignored: 10 net days leave 3, while 5 leave
            ' 0.
            If tDiasIncapacidad < 7 Then
                tDiasIncapacidad = 0
            Else
                tDiasIncapacidad = tDiasIncapacidad - 7
            End If
            Dim DiasAusenciasImss As Integer
            ' Current-period absences net of the same three day kinds; this value is subtracted
            ' again below for the invalidity and cesantía day counts.
            DiasAusenciasImss = mCONCEPTOS("DAUS").Total
            DiasAusenciasImss = DiasAusenciasImss - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            ' Example: monthly 10 gives 3 after the allowance, period DAUS 4 minus 1 DINCAP gives
            ' 3, so DiasAusencias is 6.
            DiasAusencias = tDiasIncapacidad + DiasAusenciasImss
            DiasAusencias = IIf(DiasAusencias < 0, 0, DiasAusencias)

            ' Base day count for the quotas is DVIG plus DPEND for this period.
            DiasTrabajador = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total
            Dim FaltasConfianza As Integer = 0
            ' One extra day is added only when all hold: a 31-day month, a period category
            ' starting with "Q" or "M", a month-end period, worker factor "C", the PagoConfianza
            ' parameter on, and operacion "N".
            If diasdelmes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                FaltasConfianza = 1
            End If
            m_Concepto = mCONCEPTOS("52")
            'Calcula Días para Prestaciones en dinero
            DiasTrabajador = DiasTrabajador + FaltasConfianza
            ' Days for the excedente part: base days minus DINCAP, DIASM and DIAST, clamped to
            ' zero below.
            DiasDefinitivoPrimaSeg = DiasTrabajador - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            'Prestaciones en Dinero
            PresBaseDiasPeriodo = DiasTrabajador - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            PresBaseDiasMes = DiasTrabajador - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            'Invalidez y Vida, Cesantía y Vejez
            RiesgoTrabajo = DiasTrabajador - DiasAusenciasImss - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Guarderias = DiasTrabajador - DiasAusenciasImss - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            ' Every day count is clamped at zero so no part of the quota can turn negative from
            ' days alone.
            DiasDefinitivoPrimaSeg = IIf(DiasDefinitivoPrimaSeg < 0, 0, DiasDefinitivoPrimaSeg)
            PresBaseDiasPeriodo = IIf(PresBaseDiasPeriodo < 0, 0, PresBaseDiasPeriodo)
            PresBaseDiasMes = IIf(PresBaseDiasMes < 0, 0, PresBaseDiasMes)
            RiesgoTrabajo = IIf(RiesgoTrabajo < 0, 0, RiesgoTrabajo)
            Guarderias = IIf(Guarderias < 0, 0, Guarderias)
            ' A captured value wins: the first nonzero of Cap1, Cap2, Cap3 becomes the total, else
            ' zero; "52A" is not touched on this path.
            If m_Concepto.Capturado Then
                If m_Concepto.Cap1 <> 0 Then
                    m_Concepto.Total = m_Concepto.Cap1
                    ' Only Cap1 is also added into DNOM, and it is added again on every call,
                    ' which changes the days d_56_CreditoInfonavit sums later.
                    mCONCEPTOS("DNOM").Total += m_Concepto.Cap1
                ElseIf m_Concepto.Cap2 <> 0 Then
                    m_Concepto.Total = m_Concepto.Cap2
                ElseIf m_Concepto.Cap3 <> 0 Then
                    m_Concepto.Total = m_Concepto.Cap3
                Else
                    m_Concepto.Total = 0
                End If
            Else
                ' Workers whose daily wage is below the DF minimum times 1.0452 get a zero total
                ' and leave at once, with "52A" unchanged; with a minimum of 100 the threshold is
                ' 104.52. This check ignores AplicaUma.
                If TRABAJADOR.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    mCONCEPTOS("52").Total = 0
                    Exit Function
                Else
                    'Prepara x asignacion septima dia ( (Dias Vaciones * Salario diario) + Prima Dominical) / Dias trab. en el Periodo.
                    EXCEDENTE = ((mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total) + mCONCEPTOS("30").Total) / 365
                    Dim septima As Double = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / DiasTrabajador
                    ' The worker's integrated daily wage is the base for the excedente,
                    ' money-benefit and medical-expense parts.
                    Dim FactorDeIntegc As Double = TRABAJADOR.SueldoIntegrado
                    ' Rate rows dated up to now, newest first; only the first row is used. With no
                    ' row every rate and cap stays 0, so all five parts come out 0.
                    dias = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
                    If dias.Length > 0 Then
                        dia = dias(0)
                        ' A DBNull column yields 0 for that rate or cap.
                        pctExcedente = IIf(Not IsDBNull(dia("cpt")), dia("cpt"), 0)
                        pctPrmDatDinero = IIf(Not IsDBNull(dia("pdt")), dia("pdt"), 0)
                        pctGastosMed = IIf(Not IsDBNull(dia("crpt")), dia("crpt"), 0)
                        pctInvVejez = IIf(Not IsDBNull(dia("ivt")), dia("ivt"), 0)
                        pctCesantia = IIf(Not IsDBNull(dia("cvt")), dia("cvt"), 0)
                        TopeCesantiaVejez = IIf(Not IsDBNull(dia("cvst")), dia("cvst"), 0)
                        TopeInvalidez = IIf(Not IsDBNull(dia("ivst")), dia("ivst"), 0)
                    End If
                    'Calcula Cuota Excedente

                    EXCEDENTE = (FactorDeIntegc - (salariominimo * 3)) * (pctExcedente / 100) * DiasDefinitivoPrimaSeg


                    ' A wage below three times the reference makes the product negative, so the
                    ' excedente is floored at zero.
                    If EXCEDENTE < 0 Then
                        EXCEDENTE = 0
                    End If
                    'Calcula Prestaciones en Dinero
                    PrestacionesDinero = FactorDeIntegc * (pctPrmDatDinero / 100) * PresBaseDiasPeriodo
                    'Gastos Médicos
                    GastosMedicos = FactorDeIntegc * (pctGastosMed / 100) * PresBaseDiasMes

                    '10 de mayo de 2016
                    If TRABAJADOR.SueldoIntegrado >= (TopeInvalidez * salariominimo) Then
                        InvValidez = (salariominimo * TopeInvalidez) * (pctInvVejez / 100) * RiesgoTrabajo
                    Else
                        InvValidez = TRABAJADOR.SueldoIntegrado * (pctInvVejez / 100) * RiesgoTrabajo
                    End If

                    'calcula si es x TopeCesantiaVejez
                    '10 de mayo de 2016
                    If TRABAJADOR.SueldoIntegrado >= (TopeCesantiaVejez * salariominimo) Then
                        Cesantia = (salariominimo * TopeCesantiaVejez) * (pctCesantia / 100) * Guarderias
                    Else
                        Cesantia = TRABAJADOR.SueldoIntegrado * (pctCesantia / 100) * Guarderias
                    End If

                    If EXCEDENTE < 0 Then
                        EXCEDENTE = 0
                    End If
                    ' "52" receives the sum of all five parts, and "52A" receives just the
                    ' invalidity plus cesantía portion; d_52A_IMSS_CESENTIA_VEJEZ_ keeps that
                    ' value unless "52A" is captured.
                    mCONCEPTOS("52").Total = EXCEDENTE + PrestacionesDinero + GastosMedicos + InvValidez + Cesantia
                    mCONCEPTOS("52A").Total = InvValidez + Cesantia
                End If
            End If
        Catch ex As Exception
            ' The message prefix names concept 52 so the user can tell which formula failed.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    'd_52A_IMSS_CESENTIA_VEJEZ_ 
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            ' Works on the caller's collection, so the changes below are visible to every later
            ' formula.
            Dim con = mCONCEPTOS
            ' A captured Cap1 replaces the total d_52_Imss wrote, so this must run after d_52_Imss
            ' for the manual value to stand; otherwise the computed total is kept.
            If con("52A").Capturado Then
                con("52A").Total = con("52A").Cap1
            End If


            ' Exempt and taxable parts are zeroed on every call, captured or not.
            con("52A").Exento = 0
            con("52A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    'd_52D_DEVOLUCION_IMSS_ 
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim con = mCONCEPTOS
            ' Only a captured amount sets the total; without capture the total keeps whatever
            ' value it already had.
            If con("52D").Capturado Then
                con("52D").Total = con("52D").Cap1
            End If


            ' Exempt and taxable parts are reset on every call.
            con("52D").Exento = 0
            con("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    'd_53_VALES_DESPENSA_ 
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' A captured Cap1 goes into both "53" and "45", so later formulas reading "45" see the
            ' manual amount; without capture "53" mirrors "45".
            If CONCEPTOS("53").Capturado Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
                CONCEPTOS("45").Total = CONCEPTOS("53").Cap1
            Else
                CONCEPTOS("53").Total = CONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    'd_53A_CUOTA_SIND_EXTRAORD_ 
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim con = mCONCEPTOS
            ' Same captured-only rule: without capture the total is left as it was.
            If con("53A").Capturado Then
                con("53A").Total = con("53A").Cap1
            End If


            ' Exempt and taxable parts are zeroed whether or not the concept was captured.
            con("53A").Exento = 0
            con("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    'd_53B_CUOTA_SINDICAL_DEFUNCION_ 
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim con = mCONCEPTOS
            Dim Per = mPERIODO
            Dim tra = mTRABAJADOR

            ' Only a captured Cap1 sets the total; unlike "53A", Exento and Gravado are not reset
            ' here.
            If con("53B").Capturado Then
                con("53B").Total = con("53B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    'd_53C_SEGURO_DEFUNCION_ 
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim con = mCONCEPTOS
            Dim Per = mPERIODO
            Dim tra = mTRABAJADOR

            ' Captured-only: without capture "53C" keeps its prior total.
            If con("53C").Capturado Then
                con("53C").Total = con("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    'd_53D_VALES_DESPENSA_ 
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' A captured Cap1 always wins; the formula branch needs the total of "53", so
            ' d_53_VALES_DESPENSA_ must run first.
            If CONCEPTOS("53D").Capturado Then
                CONCEPTOS("53D").Total = CONCEPTOS("53D").Cap1
            ElseIf TRABAJADOR.ClaveCompania.Trim = "002" And PERIODO.IsMesFin = True And (TRABAJADOR.TipoFactor.Trim = "SPA" Or TRABAJADOR.TipoFactor.Trim = "SNA" Or TRABAJADOR.TipoFactor.Trim = "SMB") Then
                CONCEPTOS("53D").Total = CONCEPTOS("53").Total * 0.001
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    'd_54_FONDO_AHORRO_ 

    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' A captured nonzero Cap1 fills both "54" and "54A"; a captured Cap1 of zero leaves
            ' both totals unchanged.
            If CONCEPTOS("54").Capturado Then
                If CONCEPTOS("54").Cap1 <> 0 Then
                    CONCEPTOS("54").Total = CONCEPTOS("54").Cap1
                    CONCEPTOS("54A").Total = CONCEPTOS("54").Cap1
                End If
            Else
                ' Without capture both concepts copy the total of "42", except payroll type 6,
                ' which zeroes both.
                CONCEPTOS("54").Total = CONCEPTOS("42").Total
                CONCEPTOS("54A").Total = CONCEPTOS("42").Total
                If PERIODO.TipoNomina = 6 Then
                    CONCEPTOS("54").Total = 0
                    CONCEPTOS("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    'd_54D_ANTICIPO_FONDO_AHORRO_ 
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' Captured-only: without capture "54D" keeps its prior total.
            If CONCEPTOS("54D").Capturado Then
                CONCEPTOS("54D").Total = CONCEPTOS("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    'd_55_PENSION_ALIMENTICIA_ 
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS("55").Capturado Then
                CONCEPTOS("55").Total = CONCEPTOS("55").Cap1
            Else
                ' Garnishment obligations are the sum of the "51", "51B" and "51C" totals, so
                ' those must be computed first.
                Dim ObligEmbargo As Double = CONCEPTOS("51").Total + CONCEPTOS("51B").Total + CONCEPTOS("51C").Total
                ' Loads the worker's basic kardex before the pension calculation.
                TRABAJADOR.LoadKardexBasico()
                ' The pension is computed from PERC, the garnishments, "51A", the social-security
                ' total "52" and NOGR, so d_52_Imss must run before this; the six zero arguments
                ' are passed as literals.
                CONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TRABAJADOR.ClaveCompania, TRABAJADOR.Clave, PERIODO.TipoNomina, PERIODO.Clave, CONCEPTOS("PERC").Total, ObligEmbargo, CONCEPTOS("51A").Total, CONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, CONCEPTOS("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the housing-credit deduction "56": a captured value wins, type-1 movements give
    ''' zero, and credit types 1 to 4 use a percentage, a monthly amount or a bimonthly multiple
    ''' prorated by days; any other credit type leaves the total unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim m_Concepto As CLS_CONCEPTO
            Dim pctDescto As Double = 0
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim SueldoDiario, PeriodoDias, BaseDiasMes, SueldoBaseCalculo, Salariominimo, SueldoIntegrado As Double
            Dim DiasTrabajador As Double
            'Inicializa variables locales

            PERIODO = mPERIODO
            CONCEPTOS = mANUALES
            TRABAJADOR = mTRABAJADOR
            ' Trust workers (factor "C") use a fixed 30-day month; others use the real month
            ' length, so a 28-day month gives 28.
            BaseDiasMes = IIf(TRABAJADOR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month))
            Dim existeFaltasConfianza As Integer = 0
            ' Same extra-day rule as d_52_Imss but without the operacion check.
            If Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                existeFaltasConfianza = 1
            End If
            m_Concepto = mCONCEPTOS("56")
            ' The first nonzero of Cap1, Cap2, Cap3 becomes the total, else zero.
            If m_Concepto.Capturado Then
                If m_Concepto.Cap1 <> 0 Then
                    m_Concepto.Total = m_Concepto.Cap1
                ElseIf m_Concepto.Cap2 <> 0 Then
                    m_Concepto.Total = m_Concepto.Cap2
                ElseIf m_Concepto.Cap3 <> 0 Then
                    m_Concepto.Total = m_Concepto.Cap3
                Else
                    m_Concepto.Total = 0
                End If
            Else
                ' A Tipo_mov_infonavit of 1 sends control to the zero-total branch.
                If Not (mTRABAJADOR.Tipo_mov_infonavit = 1) Then

                    'Verifica si el trabajador tiene credito de INFONAVIT en Derechohabientes
                    'o a Nomina-Otras
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional credits start from DiasCalculoInfonavit and subtract one
                        ' day per row of absences (types F, O, P, R, S) and incapacities (types I,
                        ' M, T) dated from the credit start through the period end.
                        If mTRABAJADOR.InfonavitProporcional Then

                            DiasTrabajador = mTRABAJADOR.DiasCalculoInfonavit
                            ' Dates are written as dd/MM/yyyy inside the filter strings, so the
                            ' comparison follows the DataTable column types.
                            Dim condicion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim dts As DataRow() = gdtFALTAS.Select(condicion)
                            Dim Dias = dts.Length
                            condicion = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            dts = gdtINCAPACIDADES.Select(condicion)
                            Dias += dts.Length
                            DiasTrabajador = DiasTrabajador - Dias

                            ' Clamped so more absence rows than days give zero days rather than a
                            ' negative deduction.
                            If DiasTrabajador <= 0 Then
                                DiasTrabajador = 0
                            End If
                        Else
                            ' Non-proportional credits count DNOM, DVAC, DIASC, DPEND and SEPD
                            ' days plus the trust-worker extra day; DNOM includes any Cap1 that
                            ' d_52_Imss added.
                            DiasTrabajador = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            DiasTrabajador = DiasTrabajador + existeFaltasConfianza
                        End If

                        'Aplica formula para Maximo accesible
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before the cutoff in the code take the
                            ' percentage from the discount table; later ones use ValorCredito
                            ' directly.
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                Dim SalariosMM As Double
                                Dim SDI As Double
                                SalariosMM = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Integrated wage as a multiple of the reference: 400 / 100 = 4
                                ' selects the row whose lower bound is below 4 and whose upper
                                ' bound is 4 or more.
                                SDI = mTRABAJADOR.SueldoIntegrado / SalariosMM

                                Dim drsCreditos As DataRow()
                                drsCreditos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SDI & " AND Rango_superior >= " & SDI)
                                ' With no matching row the percentage stays 0, so the total
                                ' becomes 0.
                                If drsCreditos.Length > 0 Then

                                    ' Credit values 20, 25 and 30 pick the table column of that
                                    ' name; any other value is used as the percentage itself.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        pctDescto = drsCreditos(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        pctDescto = drsCreditos(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        pctDescto = drsCreditos(0).Item("30%")
                                    Else
                                        pctDescto = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                pctDescto = mTRABAJADOR.ValorCredito
                            End If
                            ' Example: 20 percent, wage 400, 15 days gives 20 x 6000 / 100 = 1200.
                            m_Concepto.Total = (pctDescto * (mTRABAJADOR.SueldoIntegrado * DiasTrabajador) / 100)
                            SueldoBaseCalculo = mTRABAJADOR.SueldoIntegrado * BaseDiasMes * (pctDescto / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then  'Veces Salario Minimo
                            ' Type 2 prorates a monthly amount: 3000 over a 30-day base for 15
                            ' days gives 1500.
                            m_Concepto.Total = (mTRABAJADOR.ValorCredito / BaseDiasMes) * DiasTrabajador
                            SueldoBaseCalculo = mTRABAJADOR.ValorCredito
                            SueldoBaseCalculo = ((SueldoBaseCalculo / 30) * BaseDiasMes)
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then  'Pesos
                            ' Type 3 prorates a bimonthly amount over Dias_Bim: factor 1, value
                            ' 1000, 61 bimonthly days and 15 days give 2000 / 61 x 15, about
                            ' 491.80.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim FactorSub = gPARAMS02.FactorSubcidio

                                m_Concepto.Total = ((((FactorSub * mTRABAJADOR.ValorCredito) * 2) / PERIODO.Dias_Bim) * DiasTrabajador)
                                SueldoBaseCalculo = (FactorSub * mTRABAJADOR.ValorCredito)
                                SueldoBaseCalculo = (SueldoBaseCalculo / 30) * BaseDiasMes
                            Else
                                ' Without a positive subsidy factor the multiplier is the UMA or
                                ' DF minimum, chosen by AplicaUma on "56".
                                SueldoDiario = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                m_Concepto.Total = (SueldoDiario * mTRABAJADOR.ValorCredito * 2) / PERIODO.Dias_Bim * DiasTrabajador
                                SueldoBaseCalculo = SueldoDiario * mTRABAJADOR.ValorCredito
                                SueldoBaseCalculo = (SueldoBaseCalculo / 30) * BaseDiasMes
                            End If

                        End If

                    End If
                Else
                    m_Concepto.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Captured-only: without capture "56B" keeps its prior total.
            If CONCEPTOS("56B").Capturado Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
