' Computes the withholding concepts 52 through 58 for one worker and one pay period. Results are
' written into the Total and Saldo of items in the concept collection passed in; no method returns
' a value. Most methods first test Capturado and use the manually entered Cap1, Cap2 and Cap3
' values. Otherwise they derive the amount from other concepts' totals, worker fields, gPARAMS02
' and the shared DataTables dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT.
' Call order matters: d_55 reads the 52 total and d_56 adds the SEVI total it sets itself. Every
' method catches its own exceptions and reports them in a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO

#Region "    RETENCIONES       "
    ''' <summary>
    ''' Concept 52 is either taken from a captured value or built as the sum of five
    ''' rate-times-salary-times-days terms. The rates come from the newest row of dbPORCIMSS. Only
    ''' the computed path also clears 52A.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vPATRONAL As Integer
        Dim vRCV As Integer
        Try
            gCONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO
            gPERIODO = mPERIODO
            Dim oTRABAJADOR As CLS_TRABAJADORc
            oTRABAJADOR = mTRABAJADOR

            Dim gTOPEIMSS As Double
            ' gTOPEIMSS is the unit for every threshold below: 1.0452 times it for the zero
            ' cutoff, 3 times it for the first term, and vRCV or vPATRONAL times it for the caps.
            gTOPEIMSS = gPARAMS02.SalarioMinimoDf
            Dim gSALARIO_MINIMO As Double
            gSALARIO_MINIMO = GetSalarioMinimo_(oTRABAJADOR, gPERIODO)

            Dim I As Integer

            Dim DIAS_COTIZADOS As Integer
            ' DIAS_COTIZADOS is an Integer, so the DVIG total is converted to a whole number here.
            ' It is only extended with other day counts on the computed path.
            DIAS_COTIZADOS = gCONCEPTOS("DVIG").Total
            Dim concepto52 As CLS_CONCEPTO
            concepto52 = mCONCEPTOS.Item("52")
            ' Manual values win in the order Cap1, Cap2, Cap3; all zero gives 0. Only a Cap1 value
            ' skips the rest of the method.
            If concepto52.Capturado Then
                If Not concepto52.Cap1 = 0 Then
                    concepto52.Total = concepto52.Cap1
                    GoTo TERMINAR
                Else
                    If Not concepto52.Cap2 = 0 Then
                        concepto52.Total = concepto52.Cap2
                    Else
                        If Not concepto52.Cap3 = 0 Then
                            concepto52.Total = concepto52.Cap3
                        Else
                            concepto52.Total = 0
                        End If
                    End If
                End If
            Else
                ' A worker whose integrated salary is below 1.0452 times the base pays nothing.
                ' For example, with a base of 100 the cutoff is 104.52, so 104 gives a total of 0
                ' and the jump skips the whole calculation.
                If oTRABAJADOR.SueldoIntegrado < gTOPEIMSS * 1.0452 Then
                    gCONCEPTOS.Item("52").Total = 0
                    GoTo TERMINAR
                End If

                Dim TopeLIMITE_PATRONAL2 As Double
                TopeLIMITE_PATRONAL2 = (gCONCEPTOS.Item("DVAC").Total * gCONCEPTOS.Item("21").Total + gCONCEPTOS.Item("30").Total) / 365

                Dim SBC As Double
                SBC = (gCONCEPTOS.Item("10").Total + gCONCEPTOS.Item("19").Total + gCONCEPTOS.Item("18").Total + gCONCEPTOS.Item("17").Total + gCONCEPTOS.Item("45").Total) / (oTRABAJADOR.DiasTrabajados)
                Dim SUELDO_INTEGRADO As Double
                SUELDO_INTEGRADO = oTRABAJADOR.SueldoIntegrado

                Dim eIMSS() As DataRow
                Dim IMSS As DataRow
                Dim DESCUENTO_IMSS As Double
                Dim CUOTA_PATRONAL As Double
                Dim CUOTA_RETIRO As Double
                Dim APORTACION_INFONAVIT As Double
                Dim APORTACION_VEJEZ As Double

                ' ret 52 IMSS
                eIMSS = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
                ' The filter keeps rows dated on or before the current clock time, newest first,
                ' so eIMSS(0) is the latest rate row regardless of the period's dates. If no row
                ' matches, every rate stays 0 and all five terms come out 0. With vRCV at 0, the
                ' cap branch is taken with a cap of 0.
                If eIMSS.Length > 0 Then
                    IMSS = eIMSS(0)
                    ' A DBNull column becomes 0. Rate to term mapping: cpt feeds
                    ' ENFERMEDAD_GENERAL, pdt feeds CUOTA_PATRONAL_C, crpt feeds
                    ' INFONAVIT_PATRONAL, ivt with cap ivst feeds BYF_PATRONAL_RCV, and cvt with
                    ' cap cvst feeds BYF_PATRONAL.
                    DESCUENTO_IMSS = IIf(IsDBNull(IMSS.Item("cpt")) = False, IMSS.Item("cpt"), 0)
                    CUOTA_PATRONAL = IIf(IsDBNull(IMSS.Item("pdt")) = False, IMSS.Item("pdt"), 0)
                    CUOTA_RETIRO = IIf(IsDBNull(IMSS.Item("crpt")) = False, IMSS.Item("crpt"), 0)
                    APORTACION_INFONAVIT = IIf(IsDBNull(IMSS.Item("ivt")) = False, IMSS.Item("ivt"), 0)
                    APORTACION_VEJEZ = IIf(IsDBNull(IMSS.Item("cvt")) = False, IMSS.Item("cvt"), 0)
                    ' vPATRONAL and vRCV are Integers, so a fractional table value is rounded to a
                    ' whole multiplier when assigned.
                    vPATRONAL = IIf(IsDBNull(IMSS.Item("cvst")) = False, IMSS.Item("cvst"), 0)
                    vRCV = IIf(IsDBNull(IMSS.Item("ivst")) = False, IMSS.Item("ivst"), 0)
                End If

                DIAS_COTIZADOS = DIAS_COTIZADOS + gCONCEPTOS.Item("DPEND").Total + gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("DPXP").Total
                I = gCONCEPTOS.Item("DAUS").Total
                Dim DIAS_INCAPACIDAD As Integer
                DIAS_INCAPACIDAD = gCONCEPTOS.Item("DINCAP").Total

                '******************************************INICIA SE CALCULO DEL 52
                Dim ENFERMEDAD_GENERAL As Double
                ENFERMEDAD_GENERAL = (SUELDO_INTEGRADO - gTOPEIMSS * 3) * (DESCUENTO_IMSS / 100) * (DIAS_COTIZADOS + I)
                If ENFERMEDAD_GENERAL < 0 Then ENFERMEDAD_GENERAL = 0

                Dim CUOTA_PATRONAL_C As Double
                ' Unlike the first term, this one charges the full integrated salary with no floor
                ' or cap. For example, 500 * (pdt / 100) * (DIAS_COTIZADOS + I).
                CUOTA_PATRONAL_C = (SUELDO_INTEGRADO * (CUOTA_PATRONAL / 100)) * (DIAS_COTIZADOS + I)

                Dim INFONAVIT_PATRONAL As Double
                INFONAVIT_PATRONAL = (SUELDO_INTEGRADO * (CUOTA_RETIRO / 100)) * (DIAS_COTIZADOS + I)

                Dim BYF_PATRONAL_RCV As Double
                ' The salary is capped at vRCV times the base, and days exclude I. For example,
                ' vRCV 25 and base 100 give a cap of 2500, so a salary of 3000 is charged as 2500
                ' while a salary of 500 is charged as 500.
                If oTRABAJADOR.SueldoIntegrado >= (vRCV * gTOPEIMSS) Then
                    BYF_PATRONAL_RCV = ((gTOPEIMSS * vRCV) * (APORTACION_INFONAVIT / 100)) * DIAS_COTIZADOS
                Else
                    BYF_PATRONAL_RCV = (oTRABAJADOR.SueldoIntegrado * (APORTACION_INFONAVIT / 100)) * DIAS_COTIZADOS
                End If

                Dim BYF_PATRONAL As Double
                ' The same capping as the previous term, using vPATRONAL as the multiplier and cvt
                ' as the rate.
                If oTRABAJADOR.SueldoIntegrado >= (vPATRONAL * gTOPEIMSS) Then
                    BYF_PATRONAL = ((gTOPEIMSS * vPATRONAL) * (APORTACION_VEJEZ / 100)) * DIAS_COTIZADOS
                Else
                    BYF_PATRONAL = (oTRABAJADOR.SueldoIntegrado * (APORTACION_VEJEZ / 100)) * DIAS_COTIZADOS
                End If

                If ENFERMEDAD_GENERAL < 0 Then ENFERMEDAD_GENERAL = 0
                ' The five terms are summed into 52. 52A is zeroed only here, so a captured 52
                ' leaves 52A as it was.
                mCONCEPTOS.Item("52").Total = ENFERMEDAD_GENERAL + CUOTA_PATRONAL_C + INFONAVIT_PATRONAL + BYF_PATRONAL_RCV + BYF_PATRONAL
                mCONCEPTOS.Item("52A").Total = 0
                '******************************************FIN DE CALCULO DEL 52
            End If

' Both GoTo jumps land here and only leave the Try block, so they end the method early with 52
' already set.
TERMINAR:

        Catch ex As Exception
            ' Any exception is shown and swallowed. Totals assigned before the failure keep their
            ' new values and the caller continues.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured non-zero Cap1 sets both 53 and 45 to that amount. A captured zero Cap1 changes
    ''' neither. When not captured, 53 simply copies the current 45 total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            gCONCEPTOS = mCONCEPTOS
            If gCONCEPTOS.Item("53").Capturado Then
                If Not gCONCEPTOS.Item("53").Cap1 = 0 Then
                    gCONCEPTOS.Item("53").Total = gCONCEPTOS.Item("53").Cap1
                    gCONCEPTOS.Item("45").Total = gCONCEPTOS.Item("53").Cap1
                End If
            Else
                gCONCEPTOS.Item("53").Total = gCONCEPTOS.Item("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 54 and 54A both mirror the 42 total when not captured. Saldo is updated only on
    ''' that path, as the annual accumulation plus this period's total.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            gCONCEPTOS = mCONCEPTOS
            If gCONCEPTOS.Item("54").Capturado Then
                If Not gCONCEPTOS.Item("54").Cap1 = 0 Then
                    gCONCEPTOS.Item("54").Total = gCONCEPTOS.Item("54").Cap1
                    gCONCEPTOS.Item("54A").Total = gCONCEPTOS.Item("54").Cap1
                End If
            Else
                gCONCEPTOS.Item("54").Total = gCONCEPTOS.Item("42").Total
                gCONCEPTOS.Item("54A").Total = gCONCEPTOS.Item("42").Total

                ' Only the presence of 54 in mANUALES is tested; 54A is read from mANUALES
                ' whenever 54 is found. For example, an annual accumulation of 1200 plus a total
                ' of 100 gives a Saldo of 1300.
                If mANUALES.Item("54") IsNot Nothing Then
                    gCONCEPTOS.Item("54").Saldo = mANUALES.Item("54").AcumuladoAnual + gCONCEPTOS.Item("54").Total
                    gCONCEPTOS.Item("54A").Saldo = mANUALES.Item("54A").AcumuladoAnual + gCONCEPTOS.Item("54A").Total
                Else
                    gCONCEPTOS.Item("54").Saldo = gCONCEPTOS.Item("54").Total
                    gCONCEPTOS.Item("54A").Saldo = gCONCEPTOS.Item("54A").Total
                End If
            
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 55 takes Cap1 even when it is 0, with no Cap2 or Cap3 fallback. Otherwise the
    ''' amount comes from CalculaPensionAlimenticia, fed with the current PERC, 51, 51A and 52
    ''' totals. Concept 52 must therefore already be computed for this period.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO

        Try
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS
            gPERIODO = mPERIODO

            If gCONCEPTOS.Item("55").Capturado Then
                gCONCEPTOS.Item("55").Total = gCONCEPTOS.Item("55").Cap1
            Else
                ' LoadKardexBasico is called on the worker before the worker's company and key are
                ' passed to the calculation.
                gTRABAJADOR.LoadKardexBasico()
                gCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(gTRABAJADOR.ClaveCompania, _
                                                                                     gTRABAJADOR.Clave, _
                                                                                     gPERIODO.TipoNomina, gPERIODO.Clave, gCONCEPTOS.Item("PERC").Total, gCONCEPTOS.Item("51").Total, _
                                                                                     gCONCEPTOS.Item("51A").Total, gCONCEPTOS.Item("52").Total, _
                                                                                     0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56 comes from captured values, or from the credit type, the days counted and the
    ''' worker's credit value, with the SEVI total added on top. A Tipo_mov_infonavit of 1 forces 0.
    ''' A TipoCredito outside 1 to 4 leaves the 56 total untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gPERIODO As CLS_PERIODO
            Dim gANUALES As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            gPERIODO = mPERIODO
            gANUALES = mANUALES
            oTRABAJADOR = mTRABAJADOR
            Dim DIAS_DEL_MES As Double
            Dim PORCENTAJE_APLICABLE As Double = 0
            DIAS_DEL_MES = Date.DaysInMonth(gPERIODO.FechaInicial.Year, gPERIODO.FechaInicial.Month)

            Dim concepto56 As CLS_CONCEPTO
            concepto56 = mCONCEPTOS.Item("56")


            'se valida los incapacidades y faltas
            Dim DIAS_COTIZADOS As Double
            If concepto56.Capturado Then
                If Not concepto56.Cap1 = 0 Then
                    concepto56.Total = concepto56.Cap1
                Else
                    If Not concepto56.Cap2 = 0 Then
                        concepto56.Total = concepto56.Cap2
                    Else
                        If Not concepto56.Cap3 = 0 Then
                            concepto56.Total = concepto56.Cap3
                        Else
                            concepto56.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' la poliza del infonavit
                        If gANUALES.Item("SEVI").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            ' SEVI is charged only while the bimonthly accumulation is below the
                            ' policy amount. At a bimester or month end the remainder is charged,
                            ' so policy 15 with 5 accumulated gives 10. At a bimester start the
                            ' full amount is charged. Any other period leaves SEVI as it was.
                            If gPERIODO.IsBimestreFin Or gPERIODO.IsMesFin Then
                                mCONCEPTOS.Item("SEVI").Total = gPARAMS02.PolizaSeguroInfonavit - gANUALES.Item("SEVI").AcumuladoBimestral
                            ElseIf gPERIODO.IsBimestreInicio Then
                                mCONCEPTOS.Item("SEVI").Total = gPARAMS02.PolizaSeguroInfonavit
                            End If

                        Else
                            mCONCEPTOS.Item("SEVI").Total = 0
                        End If
                        ' In proportional mode the days start from DiasCalculoInfonavit. One day
                        ' is removed per matching absence or incapacity row from the credit start
                        ' date through the period end.
                        If mTRABAJADOR.InfonavitProporcional Then
                            DIAS_COTIZADOS = mTRABAJADOR.DiasCalculoInfonavit

                            Dim sss As String
                            ' Single quotes in the worker key are doubled so the filter string
                            ' stays valid. Dates are formatted dd/MM/yyyy, and only rows whose
                            ' tipo is F, O, P, R or S are counted.
                            sss = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(gPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim eFALTAS() As DataRow
                            Dim CONT As Integer
                            eFALTAS = gdtFALTAS.Select(sss)
                            CONT = eFALTAS.Length

                            ' se consideran las incapacidades.
                            sss = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(gPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            eFALTAS = gdtINCAPACIDADES.Select(sss)

                            ' Each incapacity row of type I, M or T counts like an absence. For
                            ' example, 15 days minus 2 absences and 1 incapacity leaves 12, and a
                            ' result below 1 is floored to 0.
                            CONT = CONT + eFALTAS.Length
                            DIAS_COTIZADOS = DIAS_COTIZADOS - CONT
                            If DIAS_COTIZADOS <= 0 Then DIAS_COTIZADOS = 0
                        Else
                            ' Outside proportional mode the days are DVIG + DVAC + DPEND + SEPD
                            ' minus DAUS, with no floor. For example, 15 + 0 + 0 + 0 - 2 = 13.
                            DIAS_COTIZADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            DIAS_COTIZADOS = DIAS_COTIZADOS - mCONCEPTOS.Item("DAUS").Total
                        End If
                        
                        ' trae los dias que va aplicar eL INFONAVIT
                        Dim DIAS_TOPE As Double
                        DIAS_TOPE = mTRABAJADOR.DiasTopeInfonavit
                        ' Types 1 and 4 charge a percentage of salary times days, type 2 charges
                        ' ValorCredito / 30 per day, and type 3 charges SalarioMinimoDf *
                        ' ValorCredito / 30 per day. For example, with 13 days type 2 with value
                        ' 600 gives 260, and type 3 with minimum 100 and value 3 gives 130.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' 1 = FOVI Y 4 = IMPORTE
                            If oTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then ' se calcula el porcentaje en base al factor
                                Dim rows56() As DataRow
                                Dim factor As Double
                                ' For credits granted on or before the fixed cutoff date, the
                                ' percentage is read from a table. The worker's salary is
                                ' expressed in minimum wages, so 500 / 100 gives a factor of 5,
                                ' and the table row is chosen where Rango_inferior < 5 <=
                                ' Rango_superior.
                                factor = GetSalarioMinimo_(oTRABAJADOR, gPERIODO)
                                Dim factor_trabajador As Double
                                factor_trabajador = oTRABAJADOR.SueldoIntegrado / factor
                                rows56 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & factor_trabajador & " AND Rango_superior >= " & factor_trabajador)
                                ' A ValorCredito of 20, 25 or 30 selects the matching column, and
                                ' any other value is used directly as the percentage. With no
                                ' matching row the percentage stays 0, so 56 becomes just the SEVI
                                ' total.
                                If rows56.Length > 0 Then
                                    ' tiene renglon
                                    If oTRABAJADOR.ValorCredito = 20 Then
                                        PORCENTAJE_APLICABLE = rows56(0).Item("20%")
                                    ElseIf oTRABAJADOR.ValorCredito = 25 Then
                                        PORCENTAJE_APLICABLE = rows56(0).Item("25%")
                                    ElseIf oTRABAJADOR.ValorCredito = 30 Then
                                        PORCENTAJE_APLICABLE = rows56(0).Item("30%")
                                    Else
                                        PORCENTAJE_APLICABLE = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ' Credits granted after the cutoff date use ValorCredito directly
                                ' as the percentage.
                                PORCENTAJE_APLICABLE = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, 20 percent of salary 500 over 13 days is 20 * (500 *
                            ' 13) / 100 = 1300.
                            concepto56.Total = PORCENTAJE_APLICABLE * (mTRABAJADOR.SueldoIntegrado * DIAS_COTIZADOS) / 100
                            Dim CREDITO_INFONAVIT As Double
                            CREDITO_INFONAVIT = mTRABAJADOR.SueldoIntegrado * DIAS_TOPE * (PORCENTAJE_APLICABLE / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' 2 = VSMGDF DIARIO

                            concepto56.Total = ((mTRABAJADOR.ValorCredito / 30) * DIAS_COTIZADOS)
                            Dim CREDITO_INFONAVIT As Double
                            CREDITO_INFONAVIT = mTRABAJADOR.ValorCredito
                            CREDITO_INFONAVIT = ((CREDITO_INFONAVIT) / 30) * DIAS_TOPE

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' 3 = SALARIO MINIMO
                            Dim factor As Double
                            ' Type 3 uses gPARAMS02.SalarioMinimoDf directly, while types 1 and 4
                            ' go through GetSalarioMinimo_ for their factor.
                            factor = gPARAMS02.SalarioMinimoDf
                            concepto56.Total = (factor * (mTRABAJADOR.ValorCredito) / 30) * DIAS_COTIZADOS
                            Dim CREDITO_INFONAVIT As Double
                            CREDITO_INFONAVIT = factor * mTRABAJADOR.ValorCredito
                            CREDITO_INFONAVIT = ((CREDITO_INFONAVIT) / 30) * DIAS_TOPE
                        End If

                        ' SEVI is added only for credit types 1 to 4. It holds whatever value it
                        ' has at this point, either set above this call or left from before when
                        ' no period condition matched.
                        concepto56.Total = concepto56.Total + mCONCEPTOS.Item("SEVI").Total
                    End If
                Else
                    concepto56.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This variant of the 56 calculation is gated on AplicaInfonavit instead of credit types 1 to
    ''' 4, and it neither sets nor adds SEVI. The table lookup uses an inclusive lower bound. Fixed
    ''' period lengths are used outside proportional mode.
    ''' </summary>
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gPERIODO As CLS_PERIODO
            Dim gANUALES As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            gPERIODO = mPERIODO
            gANUALES = mANUALES
            oTRABAJADOR = mTRABAJADOR
            Dim DIAS_DEL_MES As Double
            Dim PORCENTAJE_APLICABLE As Double = 0
            DIAS_DEL_MES = Date.DaysInMonth(gPERIODO.FechaInicial.Year, gPERIODO.FechaInicial.Month)

            Dim concepto56 As CLS_CONCEPTO
            concepto56 = mCONCEPTOS.Item("56")


            'se valida los incapacidades y faltas
            Dim DIAS_COTIZADOS As Double
            If concepto56.Capturado Then
                If Not concepto56.Cap1 = 0 Then
                    concepto56.Total = concepto56.Cap1
                Else
                    If Not concepto56.Cap2 = 0 Then
                        concepto56.Total = concepto56.Cap2
                    Else
                        If Not concepto56.Cap3 = 0 Then
                            concepto56.Total = concepto56.Cap3
                        Else
                            concepto56.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then

                    ' When AplicaInfonavit is false the 56 total is left unchanged.
                    If mTRABAJADOR.AplicaInfonavit Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            DIAS_COTIZADOS = mTRABAJADOR.DiasCalculoInfonavit
                            Dim sss As String

                            sss = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(gPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim eFALTAS() As DataRow
                            Dim CONT As Integer
                            eFALTAS = gdtFALTAS.Select(sss)
                            CONT = 0

                            ' se consideran las incapacidades.
                            sss = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(gPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            eFALTAS = gdtINCAPACIDADES.Select(sss)

                            CONT = 0
                            ' CONT is 0 here, so the days equal DiasCalculoInfonavit floored at 0,
                            ' and the rows selected above do not change the result.
                            DIAS_COTIZADOS = DIAS_COTIZADOS - CONT
                            If DIAS_COTIZADOS <= 0 Then DIAS_COTIZADOS = 0
                        Else
                            ' The category is compared as exact text: "SEMANAL" gives 7 days,
                            ' "QUINCENAL" gives 15, and any other value uses the period's Dias.
                            If gPERIODO.Categoria = "SEMANAL" Then
                                DIAS_COTIZADOS = 7
                            ElseIf gPERIODO.Categoria = "QUINCENAL" Then
                                DIAS_COTIZADOS = 15
                            Else
                                DIAS_COTIZADOS = gPERIODO.Dias
                            End If
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' 1 = FOVI Y 4 = IMPORTE
                            If oTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then ' se calcula el porcentaje en base al factor
                                Dim rows56() As DataRow
                                Dim factor As Double
                                factor = GetSalarioMinimo_(oTRABAJADOR, gPERIODO)
                                Dim factor_trabajador As Double
                                factor_trabajador = oTRABAJADOR.SueldoIntegrado / factor
                                ' Both bounds are inclusive here, so a factor equal to a boundary
                                ' can match two rows. rows56(0) is the one used.
                                rows56 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & factor_trabajador & " AND Rango_superior >= " & factor_trabajador)
                                If rows56.Length > 0 Then
                                    ' tiene renglon
                                    If oTRABAJADOR.ValorCredito = 20 Then
                                        PORCENTAJE_APLICABLE = rows56(0).Item("20%")
                                    ElseIf oTRABAJADOR.ValorCredito = 25 Then
                                        PORCENTAJE_APLICABLE = rows56(0).Item("25%")
                                    ElseIf oTRABAJADOR.ValorCredito = 30 Then
                                        PORCENTAJE_APLICABLE = rows56(0).Item("30%")
                                    Else
                                        PORCENTAJE_APLICABLE = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PORCENTAJE_APLICABLE = mTRABAJADOR.ValorCredito
                            End If

                            ' The same percentage formula as d_56_CreditoInfonavit, but without
                            ' the SEVI addition.
                            concepto56.Total = PORCENTAJE_APLICABLE * (mTRABAJADOR.SueldoIntegrado * DIAS_COTIZADOS) / 100
                            Dim CREDITO_INFONAVIT As Double
                            CREDITO_INFONAVIT = mTRABAJADOR.SueldoIntegrado * DIAS_DEL_MES * (PORCENTAJE_APLICABLE / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' 2 = VSMGDF DIARIO

                            concepto56.Total = ((mTRABAJADOR.ValorCredito / 30) * DIAS_COTIZADOS)
                            Dim CREDITO_INFONAVIT As Double
                            CREDITO_INFONAVIT = mTRABAJADOR.ValorCredito
                            CREDITO_INFONAVIT = ((CREDITO_INFONAVIT) / 30) * DIAS_DEL_MES

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' 3 = SALARIO MINIMO
                            Dim factor As Double
                            factor = gPARAMS02.SalarioMinimoDf
                            concepto56.Total = (factor * (mTRABAJADOR.ValorCredito) / 30) * DIAS_COTIZADOS
                            Dim CREDITO_INFONAVIT As Double
                            CREDITO_INFONAVIT = factor * mTRABAJADOR.ValorCredito
                            CREDITO_INFONAVIT = ((CREDITO_INFONAVIT) / 30) * DIAS_DEL_MES
                        End If


                    End If
                Else
                    concepto56.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56A has no Capturado test: the first non-zero of Cap1, Cap2 and Cap3 wins. When all
    ''' three are 0 the existing total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            gCONCEPTOS = mCONCEPTOS

            If Not gCONCEPTOS.Item("56A").Cap1 = 0 Then
                gCONCEPTOS.Item("56A").Total = gCONCEPTOS.Item("56A").Cap1
            ElseIf Not gCONCEPTOS.Item("56A").Cap2 = 0 Then
                gCONCEPTOS.Item("56A").Total = gCONCEPTOS.Item("56A").Cap2
            ElseIf Not gCONCEPTOS.Item("56A").Cap3 = 0 Then
                gCONCEPTOS.Item("56A").Total = gCONCEPTOS.Item("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56B is set from Cap1, even a zero, only when captured; otherwise its total is not
    ''' touched.
    ''' </summary>
    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            gCONCEPTOS = mCONCEPTOS
            If gCONCEPTOS.Item("56B").Capturado Then
                gCONCEPTOS.Item("56B").Total = gCONCEPTOS.Item("56B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56C works like 56B: Cap1 when captured, otherwise left unchanged.
    ''' </summary>
    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            gCONCEPTOS = mCONCEPTOS

            If gCONCEPTOS.Item("56C").Capturado Then
                gCONCEPTOS.Item("56C").Total = gCONCEPTOS.Item("56C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 and Cap3 are considered only when the item is not captured and Cap1 is 0. A captured
    ''' item takes Cap1 even when it is zero. When all three are 0 and the item is not captured, the
    ''' total is unchanged.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            gCONCEPTOS = mCONCEPTOS
            If Not gCONCEPTOS.Item("57").Cap1 = 0 Or gCONCEPTOS.Item("57").Capturado Then
                gCONCEPTOS.Item("57").Total = gCONCEPTOS.Item("57").Cap1
            ElseIf Not gCONCEPTOS.Item("57").Cap2 = 0 Then
                gCONCEPTOS.Item("57").Total = gCONCEPTOS.Item("57").Cap2
            ElseIf Not gCONCEPTOS.Item("57").Cap3 = 0 Then
                gCONCEPTOS.Item("57").Total = gCONCEPTOS.Item("57").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 58 takes Cap1, or 0 when Cap1 is 0. Otherwise the fixed CuotaSindicalMonto is
    ''' charged only for workers whose trimmed CategoriaFactor is "S" and only when that amount is
    ''' non-zero. In every other case the existing total is left as it was.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            gCONCEPTOS = mCONCEPTOS
            If gCONCEPTOS.Item("58").Capturado Then
                If Not gCONCEPTOS.Item("58").Cap1 = 0 Then
                    gCONCEPTOS.Item("58").Total = gCONCEPTOS.Item("58").Cap1
                Else
                    gCONCEPTOS.Item("58").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 Then
                    gCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

#End Region

 

End Class
End Namespace
