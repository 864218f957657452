' Deduction formulas for concepts 52 through 58 of CLS_ALDEVIA. Each method works in place on a
' shared concept collection whose items are looked up by code and carry Capturado, Cap1 to Cap3,
' Total, Saldo and accumulations. When an item is captured, the captured value replaces the
' computed one. Otherwise the total comes from worker fields, period dates and flags, gPARAMS02
' parameters and global DataTables of rates, absences, incapacities and discount ranges. None of
' the functions assigns a return value, so results reach the caller only through the items they
' change, and order matters: d_55 reads "PERC", "51", "51A", "51B" and "52", d_53 reads or
' overwrites "45", and d_52 can add days to "DVIG". Any exception is shown in a message box and
' swallowed, so totals already written stay as they are.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Windows.Forms

Imports LORVAVEX.Datos

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 52. A captured item takes the first nonzero of Cap1, Cap2 and Cap3, or 0
    ''' when all are zero. Otherwise a worker whose SueldoIntegrado is below 1.0452 times
    ''' gPARAMS02.SalarioMinimoDf gets 0. Any other worker gets five rate-based parts summed from
    ''' the newest applicable rate row: three counted over paid days plus absences, and two capped
    ''' parts counted over paid days only.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim iDiasp As Integer
        Dim iDias As Integer
        Dim iDiasCalculo As Integer
        Dim iAusentismos As Integer
        Dim iIncapacidades As Integer
        Dim vimss_ As Double
        Dim vinfonavit_ As Double
        Dim vries_ As Double
        Dim vexc_Especie As Double
        Dim vexc_dinero As Double
        Dim vprestaciones_esp As Double
        Dim vprestaciones_dines As Double
        Dim vpresta_esp_exc As Double
        Dim vpresta_dines_exc As Double
        Dim vpresta_esp_excA As Double
        Dim vpresta_dines_excA As Double
        Dim vPorcientoPatronalDia As Double
        Dim vries As Double
        Dim cCONCEPTO As CLS_CONCEPTO
        Dim mPer As CLS_PERIODO
        Dim vCREDITO_FONACOT As Double
        Dim vCredito As Double
        Dim vSALARIO_DIARIO As Double
        Dim vSALARIO_MINIMO As Double
        Dim vPERIODO_INICIO As String
        Dim vPERIODO_FINAL As String
        Dim vSALARIO_BASE As Double
        Dim vSBC As Double
        Dim vcpt As Double
        Dim vrpt As Double
        Dim vcrpt As Double
        Dim vivt As Double
        Dim vcvt As Double
        Dim vivst As Integer
        Dim vcvst As Integer
        Dim vdat As System.Data.DataRow
        Dim vdats() As System.Data.DataRow
        Dim vimss_e As Double
        Dim vsbc_minimo As Double
        Dim vdias As Double
        Dim vbase As Double
        Dim vdbase As Double
        Dim vimssT As Double
        Dim vCreditoInfonavit As Double
        Dim vsalario_minimo1 As Double
        Dim mTrab As CLS_TRABAJADORc
        Try
            cCONCEPTOS = mCONCEPTOS
            mPer = mPERIODO
            mTrab = mTRABAJADOR
            ' Every threshold and cap below uses this parameter value, not the worker-specific
            ' minimum wage read on the next line.
            vsalario_minimo1 = gPARAMS02.SalarioMinimoDf
            vSALARIO_MINIMO = GetSalarioMinimo_(mTrab, mPer)

            ' DVIG is read before the captured path can add Cap1 to it, so iDias holds the day
            ' count as it arrived.
            iDias = cCONCEPTOS("DVIG").Total
            cCONCEPTO = mCONCEPTOS("52")

            If cCONCEPTO.Capturado = True Then
                If cCONCEPTO.Cap1 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                    ' A Cap1 capture also adds the same number to the DVIG total, so formulas that
                    ' run later and read DVIG see the extra days. Calling this method again adds
                    ' Cap1 once more.
                    mCONCEPTOS("DVIG").Total = mCONCEPTOS("DVIG").Total + cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2

                ElseIf cCONCEPTO.Cap3 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                Else
                    cCONCEPTO.Total = 0

                End If
            Else
                ' Example: with SalarioMinimoDf at 100 the threshold is 104.52, so an integrated
                ' salary of 104 sets 52 to 0 and leaves 52A as it was.
                If mTrab.SueldoIntegrado < (vsalario_minimo1 * 1.0452) Then
                    mCONCEPTOS("52").Total = 0
                Else
                    'traigo porcentajes

                    vSBC = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
                    vsbc_minimo = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / mTrab.DiasTrabajados

                    ' The integrated salary is the base for every part below; it replaces the
                    ' figure computed two lines earlier.
                    vSBC = mTrab.SueldoIntegrado

                    ' The rate table is filtered to rows dated up to the period's final date and
                    ' sorted newest first, so the rates in force then are used. If no row matches,
                    ' every rate stays 0 and the whole contribution comes out as 0.
                    vdats = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If vdats.Length > 0 Then
                        vdat = vdats(0)
                        ' DBNull columns become 0. The risk rate vrpt is read from the "pdt"
                        ' column. vcvst and vivst are Integer, so the cap multipliers read here
                        ' are rounded to whole numbers.
                        vcpt = IIf(Not IsDBNull(vdat("cpt")), vdat("cpt"), 0)
                        vrpt = IIf(Not IsDBNull(vdat("pdt")), vdat("pdt"), 0)
                        vcrpt = IIf(Not IsDBNull(vdat("crpt")), vdat("crpt"), 0)
                        vivt = IIf(Not IsDBNull(vdat("ivt")), vdat("ivt"), 0)
                        vcvt = IIf(Not IsDBNull(vdat("cvt")), vdat("cvt"), 0)
                        vcvst = IIf(Not IsDBNull(vdat("cvst")), vdat("cvst"), 0)
                        vivst = IIf(Not IsDBNull(vdat("ivst")), vdat("ivst"), 0)
                    End If

                    ' Paid days are the DVIG total plus DPEND, DVAC and DPXP. Since iDiasp is
                    ' Integer, a fractional sum is rounded.
                    iDiasp = (iDias + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)
                    iAusentismos = mCONCEPTOS("DAUS").Total
                    iIncapacidades = mCONCEPTOS("DINCAP").Total


                    ' Only the part of the base above three minimum wages is charged. Example:
                    ' base 400, minimum 100, cpt 1.1 and 15 days give (400 - 300) * 0.011 * 15 =
                    ' 16.5. A base of 300 or less gives a negative value, which is clamped to 0.
                    vimss_ = (((vSBC - (vsalario_minimo1 * 3))) * (vcpt / 100)) * (iDiasp + iAusentismos)
                    If vimss_ < 0 Then vimss_ = 0

                    ' This part and the next, with the "crpt" rate, are charged on the full
                    ' integrated salary with no cap, over paid days plus absences.
                    vries_ = mTrab.SueldoIntegrado * (vrpt / 100) * (iDiasp + iAusentismos)

                    vinfonavit_ = mTrab.SueldoIntegrado * (vcrpt / 100) * (iDiasp + iAusentismos)
                    ' The base is capped at vivst minimum wages and counted over paid days only,
                    ' and vivt is reused to hold the amount. Example: vivst 25 and minimum 100 cap
                    ' the base at 2500, so a salary of 3000 is charged as 2500 * ivt% * days,
                    ' while a salary of 2000 is charged on 2000.
                    If mTrab.SueldoIntegrado >= (vivst * vsalario_minimo1) Then
                        vivt = (vsalario_minimo1 * vivst * (vivt / 100)) * iDiasp
                    Else
                        vivt = ((mTrab.SueldoIntegrado) * (vivt / 100)) * iDiasp

                    End If

                    ' Same capping as above, using the cvst multiplier and the cvt rate.
                    If mTrab.SueldoIntegrado >= (vcvst * vsalario_minimo1) Then
                        vcvt = (vsalario_minimo1 * vcvst * (vcvt / 100)) * iDiasp
                    Else
                        vcvt = ((mTrab.SueldoIntegrado) * (vcvt / 100)) * iDiasp

                    End If

                    If vimss_ < 0 Then vimss_ = 0
                    mCONCEPTOS("52").Total = vimss_ + vries_ + vinfonavit_ + vivt + vcvt

                    ' 52A is reset to 0 only on this computed path; the captured and
                    ' below-threshold paths leave it unchanged.
                    mCONCEPTOS("52A").Total = 0

                End If

            End If


        Catch ex As Exception
            ' Totals assigned before the exception keep their values, and nothing is rethrown to
            ' the caller.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Links concepts 53 and 45. A capture with a nonzero Cap1 writes Cap1 to both. A capture with
    ''' Cap1 at 0 leaves both unchanged. Without a capture, 53 mirrors the current 45 total, so 45
    ''' must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            cCONCEPTOS = mCONCEPTOS
            If cCONCEPTOS("53").Capturado = True Then
                If cCONCEPTOS("53").Cap1 <> 0 Then
                    cCONCEPTOS("53").Total = cCONCEPTOS("53").Cap1
                    cCONCEPTOS("45").Total = cCONCEPTOS("53").Cap1
                End If
            Else
                cCONCEPTOS("53").Total = cCONCEPTOS("45").Total
            End If


        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 54 and its companion 54A. A capture with a nonzero Cap1 sets both totals to
    ''' Cap1 and leaves Saldo untouched. Otherwise 54 copies the 42 total, and 54A gets 13% of the
    ''' daily salary over the counted days, capped at half of a tope. Both then get a Saldo that
    ''' adds this period to the annual accumulation.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vSalariominimo As Double, vdiasPagados As Integer, vdiasFondoAhorro As Integer
        Dim vLimFondoAhorro As Double
        Dim vSalFondoAhorro As Double
        Dim vTopeFondo As Double
        Dim mPer As CLS_PERIODO
        Dim sUnidadMovimiento As String
        Dim mTrab As CLS_TRABAJADORc
        Try
            cCONCEPTOS = mCONCEPTOS
            mPer = mPERIODO
            mTrab = mTRABAJADOR
            If cCONCEPTOS("54").Capturado = True Then
                If cCONCEPTOS("54").Cap1 <> 0 Then
                    cCONCEPTOS("54").Total = cCONCEPTOS("54").Cap1
                    cCONCEPTOS("54A").Total = cCONCEPTOS("54").Cap1
                End If

            Else
                vSalariominimo = GetSalarioMinimo_(mTrab, mPer)

                'Operacion Para El Tope Del Fondo
                vTopeFondo = vSalariominimo * 30.4166 * 10 * 0.13
                ' Example: a minimum wage of 100 gives 100 * 30.4166 * 10 * 0.13 = 3954.158,
                ' halved to a per-period cap of 1977.079.
                vTopeFondo = vTopeFondo / 2

                vdiasPagados = mPer.Dias
                ' Counted days are DVIG, DVAC and SEPD; being stored as Integer, a fractional sum
                ' is rounded.
                vdiasFondoAhorro = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total
                ' Example: a daily salary of 500 over 15 days gives 975, which is under the
                ' 1977.079 cap and is kept. A daily salary of 2000 would give 3900 and be cut to
                ' the cap.
                vSalFondoAhorro = mTrab.SueldoDiario * vdiasFondoAhorro * 0.13
                If vSalFondoAhorro > vTopeFondo Then vSalFondoAhorro = vTopeFondo

                mCONCEPTOS("54").Total = mCONCEPTOS("42").Total
                mCONCEPTOS("54A").Total = vSalFondoAhorro

                'parte acumulada
                If Not mANUALES("54") Is Nothing Then
                    mCONCEPTOS("54").Saldo = mANUALES("54").AcumuladoAnual + mCONCEPTOS("54").Total
                    mCONCEPTOS("54A").Saldo = mANUALES("54A").AcumuladoAnual + mCONCEPTOS("54A").Total
                Else
                    mCONCEPTOS("54").Saldo = mCONCEPTOS("54").Total
                    mCONCEPTOS("54A").Saldo = mCONCEPTOS("54A").Total
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 55. A capture takes Cap1, even when Cap1 is 0. Otherwise the total is 0
    ''' unless the pension has started by the period's last day. TipoPension 1 takes ValorPension
    ''' percent of a base, TipoPension 2 takes ValorPension as a fixed amount, and any other type
    ''' gives 0.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim iDiasPagados As Integer
        Dim vTotal As Double
        Dim mPer As CLS_PERIODO
        Dim mTrab As CLS_TRABAJADORc

        Try
            mTrab = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            mPer = mPERIODO

            If cCONCEPTOS("55").Capturado Then
                cCONCEPTOS("55").Total = cCONCEPTOS("55").Cap1
            Else
                If mTrab.FechaInicioPension <= mPer.FechaFinal Then
                    If mTrab.TipoPension = 1 Then
                        ' TratamientoPension 0 uses the PERC total less 51A. Any other value also
                        ' subtracts 52, 51 and 51B, so those must be computed first. Example: PERC
                        ' 10000, 51A 1000 and 20 percent give 1800; under the other treatment,
                        ' with 52 at 500 and 51 at 700, the result is (10000 - 500 - 700 - 1000) *
                        ' 0.2 = 1560.
                        If mTrab.TratamientoPension = 0 Then
                            '''' tratamiento normal
                            vTotal = (cCONCEPTOS("PERC").Total + (cCONCEPTOS("51A").Total * -1)) * mTrab.ValorPension / 100
                        Else
                            vTotal = (cCONCEPTOS("PERC").Total - cCONCEPTOS("52").Total - cCONCEPTOS("51").Total - cCONCEPTOS("51B").Total + (cCONCEPTOS("51A").Total * -1)) * mTrab.ValorPension / 100


                        End If

                    ElseIf mTrab.TipoPension = 2 Then
                        vTotal = mTrab.ValorPension
                    End If
                End If

                ' vTotal starts at 0, so a pension not yet started, or one of another type, resets
                ' 55 to 0 rather than leaving it unchanged.
                cCONCEPTOS("55").Total = vTotal

            End If


        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Computes concept 56. A capture takes the first nonzero Cap. Tipo_mov_infonavit 1 gives 0.
    ''' Credit types 1 and 4 charge a percentage of the integrated salary, and types 2 and 3 charge
    ''' a monthly amount prorated per day; either way the SEVI amount set here is added on top. Any
    ''' other credit type leaves 56 unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vPORCENTAJE As Double
        Dim vINFONAVIT As Double
        Dim vINFONAVIT_ As Double
        ' This initializer runs before the Try block, so a failure here is not caught by the
        ' handler below.
        Dim vImporteAplica As Double = System.Math.Round(mTRABAJADOR.DiasAusentismo + (mTRABAJADOR.DiasIncapacidad / 7), 2)
        Dim cCONCEPTO As CLS_CONCEPTO
        Dim vINFONAVITByMonto As Double
        Dim vInfonavitCapturado As Double = 0
        Dim vSalarioMinimo As Double
        Dim vSBC As Double
        Dim iRespuesta As Integer = MsgBoxResult.No
        Dim strFiltro As String
        Dim FilaSalarioINF() As System.Data.DataRow
        Dim vzonaSM As Double
        Dim vDiasSemQuincena As Double
        Dim iDiasPer As Double
        Dim mPer As CLS_PERIODO
        Dim Faltas() As System.Data.DataRow
        Dim Incapacidades() As System.Data.DataRow
        Dim vvalorcredito As Double
        Dim mANUAL As CLS_COLLECTION_CONCEPTOS
        Dim sSQL As String
        Dim mTrab1 As CLS_TRABAJADORc
        Dim iFaltas As Integer
        Try
            mPer = mPERIODO
            mANUAL = mANUALES
            mTrab1 = mTRABAJADOR
            ' Days of the period's starting month. In the credit path this is replaced by
            ' DiasTopeInfonavit.
            iDiasPer = System.DateTime.DaysInMonth(mPer.FechaInicial.Year, mPer.FechaInicial.Month)

            cCONCEPTO = mCONCEPTOS("56")

            If cCONCEPTO.Capturado = True Then
                If cCONCEPTO.Cap1 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2
                ElseIf cCONCEPTO.Cap3 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                Else
                    cCONCEPTO.Total = 0
                End If

            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Example with a policy of 15: an accumulation of 10 at a bimestre or
                        ' month end charges 5, and an accumulation of 0 at a bimestre start
                        ' charges 15. Any other period leaves SEVI unchanged, and once 15 has
                        ' accumulated SEVI is 0. End flags are tested first, so a period flagged
                        ' as both start and end charges the remainder.
                        If mANUAL("SEVI").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If mPER.IsBimestreFin Or mPER.IsMesFin Then ' Es fin de bimestre
                                mCONCEPTOS("SEVI").Total = gPARAMS02.PolizaSeguroInfonavit - mANUAL("SEVI").AcumuladoBimestral
                            ElseIf mPER.IsBimestreInicio Then
                                mCONCEPTOS("SEVI").Total = gPARAMS02.PolizaSeguroInfonavit
                            End If
                        Else
                            mCONCEPTOS("SEVI").Total = 0
                        End If


                        ' Proportional days are DiasCalculoInfonavit less one per absence row of
                        ' type F, O, P, R or S and one per incapacity row of type I, M or T, dated
                        ' from the credit start to the period end, floored at 0. Example: 15 days
                        ' with 2 absences and 1 incapacity give 12.
                        If mTRABAJADOR.InfonavitProporcional Then
                            vDiasSemQuincena = mTRABAJADOR.DiasCalculoInfonavit


                            vPORCENTAJE = 20

                            ' Single quotes in the worker key are doubled so the DataTable.Select
                            ' filter keeps a valid string literal. Dates are written as dd/MM/yyyy
                            ' text.
                            sSQL = "(cve146='" & mTrab1.Clave.Trim.Replace("'", "''") & _
                                 "') and (fha194>='" & Format(mTrab1.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & _
                                 "') and (tipo IN ('F','O','P','R','S'))"

                            Faltas = gdtFALTAS.Select(sSQL)
                            iFaltas = Faltas.Length

                            ' BUSCO EN LAS INCAPACIDADES PARA PODER QUITARLAS DE LOS DIAS PAGADOS
                            sSQL = "(CLAVE_TRABAJADOR='" & mTrab1.Clave.Trim.Replace("'", "''") & _
                                "') and (FECHA>='" & Format(mTrab1.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            Incapacidades = gdtINCAPACIDADES.Select(sSQL)
                            iFaltas = iFaltas + Incapacidades.Length

                            vDiasSemQuincena = vDiasSemQuincena - iFaltas

                            If vDiasSemQuincena <= 0 Then vDiasSemQuincena = 0
                        Else
                            ' Non-proportional days are DVIG, DVAC, DPEND and SEPD less DAUS, with
                            ' no floor at 0 on this path.
                            vDiasSemQuincena = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            vDiasSemQuincena = vDiasSemQuincena - mCONCEPTOS("DAUS").Total
                        End If

                        iDiasPer = mTRABAJADOR.DiasTopeInfonavit


                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            'AQUI ES % SI APLICA EL DESCUENTO SUMAR EL IMPORTE DE INFONAVIT
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                vSalarioMinimo = GetSalarioMinimo_(mTrab1, mPER)
                                ' The integrated salary expressed in minimum wages locates its
                                ' range row. The lower bound is exclusive, so a value equal to a
                                ' boundary matches the row whose upper bound equals it. Example:
                                ' 2.5 matches a row from 2 to 3.
                                vSBC = mTrab1.SueldoIntegrado / vSalarioMinimo
                                FilaSalarioINF = Nothing
                                FilaSalarioINF = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vSBC & " AND Rango_superior >= " & vSBC)

                                If FilaSalarioINF.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 picks that column's
                                    ' percentage from the row, and any other value is used as the
                                    ' percentage itself. If no row matches, the percentage stays 0
                                    ' and 56 gets only SEVI.
                                    If mTrab1.ValorCredito = 20 Then
                                        vInfonavitCapturado = FilaSalarioINF(0).Item("20%")

                                    ElseIf mTrab1.ValorCredito = 25 Then
                                        vInfonavitCapturado = FilaSalarioINF(0).Item("25%")

                                    ElseIf mTrab1.ValorCredito = 30 Then
                                        vInfonavitCapturado = FilaSalarioINF(0).Item("30%")

                                    Else
                                        vInfonavitCapturado = mTRABAJADOR.ValorCredito

                                    End If
                                End If
                            Else
                                vInfonavitCapturado = mTRABAJADOR.ValorCredito

                            End If

                            ' Example: a percentage of 20, an integrated salary of 300 and 15 days
                            ' give 20 * 4500 / 100 = 900.
                            cCONCEPTO.Total = vInfonavitCapturado * (mTRABAJADOR.SueldoIntegrado * vDiasSemQuincena) / 100

                            vINFONAVIT = (mTRABAJADOR.SueldoIntegrado * iDiasPer) * (vInfonavitCapturado / 100)

                        Else
                            'cantidad fija pesos
                            If mTRABAJADOR.TipoCredito = 2 Then
                                vPORCENTAJE = 100
                                vINFONAVITByMonto = mTRABAJADOR.ValorCredito

                                cCONCEPTO.Total = (vINFONAVITByMonto / 30) * vDiasSemQuincena
                                vvalorcredito = vINFONAVITByMonto
                                vINFONAVIT = (vvalorcredito / 30) * iDiasPer

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                vPORCENTAJE = 100
                                vzonaSM = gPARAMS02.SalarioMinimoDf
                                vINFONAVITByMonto = vzonaSM * mTRABAJADOR.ValorCredito

                                cCONCEPTO.Total = (vINFONAVITByMonto / 30) * vDiasSemQuincena
                                vvalorcredito = vzonaSM * mTRABAJADOR.ValorCredito
                                vINFONAVIT = (vvalorcredito / 30) * iDiasPer
                            End If
                        End If

                        cCONCEPTO.Total = cCONCEPTO.Total + mCONCEPTOS("SEVI").Total
                    End If

                Else
                    cCONCEPTO.Total = 0
                End If
            End If



        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like d_56_CreditoInfonavit but writes only concept 56 and never touches SEVI. It is
    ''' gated by AplicaInfonavit rather than by the credit type list, keeps iDiasPer at the days of
    ''' the month, and matches discount ranges with an inclusive lower bound. When AplicaInfonavit
    ''' is off, or the credit type is not 1 to 4, 56 is left unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vPORCENTAJE As Double
        Dim vINFONAVIT As Double
        Dim vINFONAVIT_ As Double
        ' As in the method above, this initializer runs before Try, outside the handler.
        Dim vImporteAplica As Double = System.Math.Round(mTRABAJADOR.DiasAusentismo + (mTRABAJADOR.DiasIncapacidad / 7), 2)
        Dim cCONCEPTO As CLS_CONCEPTO
        Dim vINFONAVITByMonto As Double
        Dim vInfonavitCapturado As Double = 0
        Dim vSalarioMinimo As Double
        Dim vSBC As Double
        Dim iRespuesta As Integer = MsgBoxResult.No
        Dim strFiltro As String
        Dim FilaSalarioINF() As System.Data.DataRow
        Dim vzonaSM As Double
        Dim vDiasSemQuincena As Double
        Dim iDiasPer As Double
        Dim mPer As CLS_PERIODO
        Dim Faltas() As System.Data.DataRow
        Dim Incapacidades() As System.Data.DataRow
        Dim vvalorcredito As Double
        Dim mANUAL As CLS_COLLECTION_CONCEPTOS
        Dim sSQL As String
        Dim mTrab1 As CLS_TRABAJADORc
        Dim iFaltas As Integer

        Try
            mPer = mPERIODO
            mANUAL = mANUALES
            mTrab1 = mTRABAJADOR
            iDiasPer = System.DateTime.DaysInMonth(mPer.FechaInicial.Year, mPer.FechaInicial.Month)

            cCONCEPTO = mCONCEPTOS("56")

            If cCONCEPTO.Capturado = True Then
                If cCONCEPTO.Cap1 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2
                ElseIf cCONCEPTO.Cap3 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                Else
                    cCONCEPTO.Total = 0
                End If

            Else
                ' A capture is honored first; after that, Tipo_mov_infonavit 1 sets 56 to 0.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.AplicaInfonavit Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            vDiasSemQuincena = mTRABAJADOR.DiasCalculoInfonavit

                            sSQL = "(cve146='" & mTrab1.Clave.Trim.Replace("'", "''") & _
                                 "') and (fha194>='" & Format(mTrab1.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & _
                                 "') and (tipo IN ('F','O','P','R','S'))"

                            Faltas = gdtFALTAS.Select(sSQL)
                            iFaltas = 0

                            sSQL = "(CLAVE_TRABAJADOR='" & mTrab1.Clave.Trim.Replace("'", "''") & _
                                "') and (FECHA>='" & Format(mTrab1.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            Incapacidades = gdtINCAPACIDADES.Select(sSQL)
                            iFaltas = 0

                            ' iFaltas is 0 at this point, so the proportional days equal
                            ' DiasCalculoInfonavit floored at 0.
                            vDiasSemQuincena = vDiasSemQuincena - iFaltas

                            If vDiasSemQuincena <= 0 Then vDiasSemQuincena = 0
                        Else

                            ' Category strings must match exactly in upper case. Any other
                            ' category falls back to the period's own day count.
                            If mPer.Categoria = "SEMANAL" Then
                                vDiasSemQuincena = 7
                            ElseIf mPer.Categoria = "QUINCENAL" Then
                                vDiasSemQuincena = 15
                            Else
                                vDiasSemQuincena = mPer.Dias
                            End If

                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            'AQUI ES % SI APLICA EL DESCUENTO SUMAR EL IMPORTE DE INFONAVIT
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                vSalarioMinimo = GetSalarioMinimo_(mTrab1, mPER)
                                vSBC = mTrab1.SueldoIntegrado / vSalarioMinimo
                                FilaSalarioINF = Nothing
                                ' Both bounds are inclusive here, so a value on a shared boundary
                                ' can match two rows; the first row returned is used.
                                FilaSalarioINF = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & vSBC & " AND Rango_superior >= " & vSBC)

                                If FilaSalarioINF.Length > 0 Then
                                    If mTrab1.ValorCredito = 20 Then
                                        vInfonavitCapturado = FilaSalarioINF(0).Item("20%")

                                    ElseIf mTrab1.ValorCredito = 25 Then
                                        vInfonavitCapturado = FilaSalarioINF(0).Item("25%")

                                    ElseIf mTrab1.ValorCredito = 30 Then
                                        vInfonavitCapturado = FilaSalarioINF(0).Item("30%")

                                    Else
                                        vInfonavitCapturado = mTRABAJADOR.ValorCredito

                                    End If
                                End If
                            Else
                                vInfonavitCapturado = mTRABAJADOR.ValorCredito

                            End If

                            ' Same formula as the method above: percentage times integrated salary
                            ' times days, divided by 100.
                            cCONCEPTO.Total = vInfonavitCapturado * (mTRABAJADOR.SueldoIntegrado * vDiasSemQuincena) / 100

                            vINFONAVIT = (mTRABAJADOR.SueldoIntegrado * iDiasPer) * (vInfonavitCapturado / 100)
                        Else
                            'cantidad fija pesos
                            If mTRABAJADOR.TipoCredito = 2 Then
                                vPORCENTAJE = 100
                                vINFONAVITByMonto = mTRABAJADOR.ValorCredito

                                cCONCEPTO.Total = (vINFONAVITByMonto / 30) * vDiasSemQuincena
                                vvalorcredito = vINFONAVITByMonto
                                vINFONAVIT = (vvalorcredito / 30) * iDiasPer

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                vPORCENTAJE = 100
                                vzonaSM = gPARAMS02.SalarioMinimoDf
                                vINFONAVITByMonto = vzonaSM * mTRABAJADOR.ValorCredito

                                cCONCEPTO.Total = (vINFONAVITByMonto / 30) * vDiasSemQuincena
                                vvalorcredito = vzonaSM * mTRABAJADOR.ValorCredito
                                vINFONAVIT = (vvalorcredito / 30) * iDiasPer
                            End If
                        End If

                    End If
                Else
                    cCONCEPTO.Total = 0

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try
    End Function

    '/*
    '     56A
    '     AJUSTE INFONAVIT
    '    */
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            cCONCEPTOS = mCONCEPTOS

            ' No capture flag is checked. The first nonzero of Cap1, Cap2 and Cap3 wins, and when
            ' all are zero the total is left as it was.
            If cCONCEPTOS("56A").Cap1 <> 0 Then
                cCONCEPTOS("56A").Total = cCONCEPTOS("56A").Cap1
            ElseIf cCONCEPTOS("56A").Cap2 <> 0 Then
                cCONCEPTOS("56A").Total = cCONCEPTOS("56A").Cap2
            ElseIf cCONCEPTOS("56A").Cap3 <> 0 Then
                cCONCEPTOS("56A").Total = cCONCEPTOS("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            cCONCEPTOS = mCONCEPTOS

            ' A capture copies Cap1 even when Cap1 is 0; an uncaptured item keeps its current
            ' total.
            If cCONCEPTOS("56B").Capturado Then
                cCONCEPTOS("56B").Total = cCONCEPTOS("56B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            cCONCEPTOS = mCONCEPTOS

            ' Same rule as 56B: a capture copies Cap1, and otherwise the total is left as it was.
            If cCONCEPTOS("56C").Capturado Then
                cCONCEPTOS("56C").Total = cCONCEPTOS("56C").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function

    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            cCONCEPTOS = mCONCEPTOS

            ' A captured item always takes Cap1, even when Cap1 is 0 and Cap2 is set. An
            ' uncaptured item takes the first nonzero Cap, or keeps its total when all are zero.
            If cCONCEPTOS("57").Cap1 <> 0 Or cCONCEPTOS("57").Capturado Then
                cCONCEPTOS("57").Total = cCONCEPTOS("57").Cap1
            ElseIf cCONCEPTOS("57").Cap2 <> 0 Then
                cCONCEPTOS("57").Total = cCONCEPTOS("57").Cap2
            ElseIf cCONCEPTOS("57").Cap3 <> 0 Then
                cCONCEPTOS("57").Total = cCONCEPTOS("57").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            cCONCEPTOS = mCONCEPTOS

            ' A capture gives Cap1, or 0 when Cap1 is 0. Without a capture, a worker whose trimmed
            ' CategoriaFactor is "S" gets the flat CuotaSindicalMonto when that amount is nonzero,
            ' and anyone else keeps the existing total.
            If cCONCEPTOS("58").Capturado Then
                If cCONCEPTOS("58").Cap1 <> 0 Then
                    cCONCEPTOS("58").Total = cCONCEPTOS("58").Cap1
                Else
                    cCONCEPTOS("58").Total = 0
                End If

            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                cCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

End Class
