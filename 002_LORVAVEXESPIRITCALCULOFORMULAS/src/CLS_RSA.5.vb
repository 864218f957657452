' Computes the deduction concepts of one worker's payroll period. Each function either takes a
' manually captured value (Capturado, Cap1 to Cap3) or derives a Total from other concepts in the
' period collection, month-to-date or annual accumulations, the period, the worker and global
' tables and parameters. It then writes Total, and sometimes Saldo or Cap3, back into that
' collection. Call order matters: 53 reads 45, 54 reads 42, 55 reads PERC, 51, 51A and 52, and 52
' and 59 read day-count concepts. Each function reports any exception in a message box and carries
' on, so the caller never sees a failure.
Imports Lorvavex.Formulas.Base
Imports LORVAVEX.ESPIRIT.DATOS


Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Imports MINETRA.ISR_VB.VariablesGlobales
Imports MINETRA.ISR_VB.Procedimientos
Imports MINETRA.ISR_VB.Funciones
Imports System.Math

Imports LORVAVEX.ESPIRIT
Imports MINETRA.ISR_VB

Partial Public Class CLS_RSA
    Implements I_FORMULARIO


#Region "CONCEPTOS EXTRAORDINARIAS"


    '****************************************************************************************'
    ' COMPLEMENTO DEL SUBSIDIO AL EMPLEO                                                    '
    '****************************************************************************************'
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim LC As CLS_COLLECTION_CONCEPTOS

        Try
            ' Cap1 of 51E wins. Otherwise its Cap2, then its Cap3, is used when non-zero.
            ' With all zero, Total is left as it was.
            LC = mCONCEPTOS
            '
            If LC("51E").Cap1 <> 0 Then
                ' Si Recibio subsidio
                LC("51E").Total = LC("51E").Cap1
            ElseIf LC("51E").Cap2 <> 0 Then
                ' Si no recibio Subsidio Y recibio ISR Mensual
                LC("51E").Total = LC("51E").Cap2
            ElseIf LC("51E").Cap3 <> 0 Then
                ' Si no recibio ISR_Mensual
                LC("51E").Total = LC("51E").Cap3
            End If

        Catch ex As Exception
            ' An exception raised while reading or writing 51E is only shown to the user and
            ' swallowed, so the calculation goes on with the next concept.
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************'
    ' CALCULO DEL DEDUCCION DE IMSS                                                         '
    '****************************************************************************************'
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim LC As CLS_COLLECTION_CONCEPTOS
        ' 
        Dim DiasOrdinariosExcluyentesDeImss As Integer
        Dim DiasNecesariosCalculoImss As Integer
        Dim GranTotal As Double
        Dim DiasMes As Integer
        Dim DiasPeridoPrima As Integer
        Dim DiasPeridoSueldo As Integer
        Dim Extras As Integer
        Dim DiasBaseCalculoImss As Integer
        Dim UltSalarioMinimo As Double
        Dim SueldoIntegrado As Double
        '
        Dim SalarioMinimoDf As Double
        Dim filas() As DataRow
        Dim fila As DataRow
        Dim PrimaIMSS As Double
        Dim PrimaIMSSAdicional As Double = 0
        Dim PrimaIMSSAdicional2 As Double = 0
        Dim SueldosTotal As Double
        Dim PrimaIMSSAdicionalDEd As Integer = 0
        Dim ded1 As Double = 0
        Dim ded2 As Integer = 0

        Try
            LC = mCONCEPTOS

            ' ********************************************************************** '
            ' Son los dias que se deben aplicar al calculo del seguro social         '
            ' En base a las Faltas se disminuyen los dias de prima de Riesgo y Sueldo'
            ' ********************************************************************** '
            ' CALCULA DIAS PARA APLICAR SDBC '
            SalarioMinimoDf = gPARAMS02.SalarioMinimoDf
            UltSalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))

            ' DiasMes is the length of the month holding the period's start date, for example 31
            ' for a start in a 31-day month. It is used only to decide whether the extra day
            ' applies.
            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            '#
            DiasBaseCalculoImss = mANUALES("DAUS").AcumuladoMensual + LC("DAUS").Total
            ' The month-to-date base adds DAUS accumulated this month to the current DAUS, then
            ' subtracts the DINCAP, DIASM and DIAST days, both accumulated and current. Example: 3
            ' accumulated plus 2 current DAUS, minus 1 accumulated DINCAP, gives 4. The value is
            ' used only in the greater-than-7 test further down.
            DiasBaseCalculoImss -= (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
            DiasBaseCalculoImss -= (LC("DINCAP").Total + LC("DIASM").Total + LC("DIAST").Total)


            'CALCULA LOS DIAS SUELDO Y PRIMA DE RIESGO '
            DiasPeridoSueldo = (LC("DVIG").Total + LC("DVAC").Total + LC("DPEND").Total + LC("DIASC").Total + LC("SEPD").Total + LC("DPXP").Total) 'LOS PLANO
            ' Extras becomes 1 only when every condition holds: a 31-day month, TipoNomina 2, a
            ' month-end period, a TipoTrabajador beginning with "C" after trimming, and
            ' PagoConfianza set. VB's And evaluates every operand, even after one is false.
            Extras = 0

            '' Si es mes de 31 dias se incluye al calculo el dia domingo
            If DiasMes = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin And
            Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Extras = 1 ' DOMINGO QUINCENA PAGADA EN BASE A 15 DIAS 
            End If

            'Calcula El imss las dos primas de riesgo  '
            '--------------------------------------------------

            If LC("52").Capturado Then ' Si el Imss Esta Capturado
                ' A captured 52 takes Cap1, then Cap2, then Cap3, and otherwise 0.
                If LC("52").Cap1 <> 0 Then
                    LC("52").Total = LC("52").Cap1
                    ' Only a Cap1 capture is also added onto DNOM's Total. Running this branch
                    ' twice in one calculation would add it twice.
                    LC("DNOM").Total = LC("DNOM").Total + LC("52").Cap1
                ElseIf LC("52").Cap2 <> 0 Then
                    LC("52").Total = LC("52").Cap2
                ElseIf LC("52").Cap3 <> 0 Then
                    LC("52").Total = LC("52").Cap3
                Else
                    LC("52").Total = 0
                End If

            ElseIf mTRABAJADOR.SueldoIntegrado < SalarioMinimoDf * 1.0452 Then
                ' Below the threshold no deduction is computed. Example: with SalarioMinimoDf 100
                ' the cutoff is 104.52, so a SueldoIntegrado of 104 gives 0.
                mCONCEPTOS("52").Total = 0

            Else
                Dim DiasVacacionesPagados As Double
                Dim PrimaRiesgoPorcientoPatron As Double
                Dim PrimaRiesgoPorcientoTrabaj As Double
                Dim CtaIndivisualPorcientoPatron As Double
                Dim CtaIndivisualPorcientoTrabaj As Double

                DiasVacacionesPagados = ((LC("DVAC").Total * LC("21").Total) + LC("30").Total) / 365
                SueldosTotal = (LC("10").Total + LC("19").Total + LC("18").Total + LC("17").Total + LC("45").Total) / DiasPeridoSueldo

                SueldoIntegrado = mTRABAJADOR.SueldoIntegrado
                ' Filters the rate table to rows whose FECHA is not after the current moment and
                ' sorts newest first, so filas(0) holds the latest rates in force. With no row,
                ' every rate stays 0 and the sum at the end comes out as 0.
                filas = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                If filas.Length > 0 Then
                    fila = filas(0)
                    ' A null column reads as 0. In the formulas below, cpt applies to the part
                    ' above three minimum wages, pdt and crpt apply to the full integrated wage,
                    ' ivt and cvt are rates on capped bases, and ivst and cvst are the caps
                    ' expressed as multiples of SalarioMinimoDf.
                    PrimaRiesgoPorcientoPatron = IIf(Not IsDBNull(fila.Item("cpt")), fila.Item("cpt"), 0)
                    PrimaRiesgoPorcientoTrabaj = IIf(Not IsDBNull(fila.Item("pdt")), fila.Item("pdt"), 0)
                    CtaIndivisualPorcientoPatron = IIf(Not IsDBNull(fila.Item("crpt")), fila.Item("crpt"), 0)
                    CtaIndivisualPorcientoTrabaj = IIf(Not IsDBNull(fila.Item("ivt")), fila.Item("ivt"), 0)
                    ded1 = IIf(Not IsDBNull(fila.Item("cvt")), fila.Item("cvt"), 0)
                    ' ded2 and PrimaIMSSAdicionalDEd are Integer variables, so a fractional value
                    ' in cvst or ivst is rounded when assigned.
                    ded2 = IIf(Not IsDBNull(fila.Item("cvst")), fila.Item("cvst"), 0)
                    PrimaIMSSAdicionalDEd = IIf(Not IsDBNull(fila.Item("ivst")), fila.Item("ivst"), 0)
                End If

                ' The days charged are the paid-day concepts plus the extra day. This is the same
                ' set of concepts as DiasPeridoSueldo.
                DiasNecesariosCalculoImss = LC("DVIG").Total + LC("DVAC").Total + LC("DPEND").Total + _
                                            LC("DIASC").Total + LC("SEPD").Total + Extras + LC("DPXP").Total 'LOS PLANO
                DiasPeridoPrima = LC("DINCAP").Total + LC("DIASM").Total + LC("DIAST").Total

                'Calculo para ajustar dias sueldo que se debe de pagar a empleados
                '******************************************************************
                If mPERIODO.Categoria = "QUINCENAL" And DiasPeridoPrima >= 15 Then
                    ' In a QUINCENAL period with 15 or more incapacity-type days, the extra day is
                    ' taken back out.
                    DiasNecesariosCalculoImss -= Extras
                End If
                ' DiasOrdinariosExcluyentesDeImss holds the DAUS days not already counted as
                ' incapacity-type days. Example: 4 DAUS with 1 incapacity-type day gives 3. The
                ' three counts are then floored at 0.
                DiasOrdinariosExcluyentesDeImss = LC("DAUS").Total - DiasPeridoPrima

                DiasNecesariosCalculoImss = IIf(DiasNecesariosCalculoImss <= 0, 0, DiasNecesariosCalculoImss)
                DiasPeridoPrima = IIf(DiasPeridoPrima <= 0, 0, DiasPeridoPrima)
                DiasOrdinariosExcluyentesDeImss = IIf(DiasOrdinariosExcluyentesDeImss <= 0, 0, DiasOrdinariosExcluyentesDeImss)
                ' When the month-to-date base exceeds 7, the charged days become the
                ' incapacity-type days plus the excluded days, and both are zeroed so they are not
                ' counted a second time. Example: 2 plus 3 gives 5 charged days.
                If DiasBaseCalculoImss > 7 Then '' Para baja de personal que cae en lunes
                    ' No sobrepase 6 DiasPrimas 
                    DiasNecesariosCalculoImss = DiasPeridoPrima + DiasOrdinariosExcluyentesDeImss
                    DiasPeridoPrima = 0
                    DiasOrdinariosExcluyentesDeImss = 0
                End If
                ' If the charged days fall below the other two added together, those two are
                ' dropped. Example: 4 charged days, 1 and 5 gives 4 < 6, so the multiplier used
                ' below stays 4.
                If DiasNecesariosCalculoImss < DiasPeridoPrima + DiasOrdinariosExcluyentesDeImss Then
                    DiasPeridoPrima = 0
                    DiasOrdinariosExcluyentesDeImss = 0
                End If

                'CALCULO DE LA PRIMA
                Dim UltSalarioMinimoPorTres As Double

                ' This applies cpt only to the part of the integrated wage above three minimum
                ' wages, over charged plus excluded days. Example: SueldoIntegrado 500,
                ' SalarioMinimoDf 100, cpt 1.1 and 15 days gives (500−300)×0.011×15 = 33. A wage
                ' under three minimums yields a negative value, which is floored at 0.
                UltSalarioMinimoPorTres = ((SueldoIntegrado - (SalarioMinimoDf * 3)) * (PrimaRiesgoPorcientoPatron / 100)) * (DiasNecesariosCalculoImss + DiasOrdinariosExcluyentesDeImss)

                If UltSalarioMinimoPorTres < 0 Then
                    UltSalarioMinimoPorTres = 0
                End If

                ' PrimaIMSS and GranTotal apply pdt and crpt to the full integrated wage over the
                ' same charged plus excluded days.
                PrimaIMSS = SueldoIntegrado * (PrimaRiesgoPorcientoTrabaj / 100) * (DiasNecesariosCalculoImss + DiasOrdinariosExcluyentesDeImss)
                GranTotal = SueldoIntegrado * (CtaIndivisualPorcientoPatron / 100) * (DiasNecesariosCalculoImss + DiasOrdinariosExcluyentesDeImss)


                ' The base here is the integrated wage capped at ivst minimum wages, and only the
                ' charged days are counted. Example: ivst 25 and SalarioMinimoDf 100 cap the base
                ' at 2500, so a wage of 3000 is charged on 2500.
                If mTRABAJADOR.SueldoIntegrado >= (PrimaIMSSAdicionalDEd * SalarioMinimoDf) Then
                    PrimaIMSSAdicional2 = (SalarioMinimoDf * PrimaIMSSAdicionalDEd) * (CtaIndivisualPorcientoTrabaj / 100) * DiasNecesariosCalculoImss
                Else
                    PrimaIMSSAdicional2 = mTRABAJADOR.SueldoIntegrado * (CtaIndivisualPorcientoTrabaj / 100) * DiasNecesariosCalculoImss
                End If

                ' This follows the same capping rule with cvst as the cap multiple and cvt as the
                ' rate.
                If mTRABAJADOR.SueldoIntegrado >= (ded2 * SalarioMinimoDf) Then
                    PrimaIMSSAdicional = (SalarioMinimoDf * ded2) * (ded1 / 100) * DiasNecesariosCalculoImss
                Else
                    PrimaIMSSAdicional = mTRABAJADOR.SueldoIntegrado * (ded1 / 100) * DiasNecesariosCalculoImss
                End If


                If UltSalarioMinimoPorTres < 0 Then
                    UltSalarioMinimoPorTres = 0
                End If

                ' The deduction is the sum of all five parts. 52A is reset only on this computed
                ' path; the captured and below-threshold paths leave it unchanged.
                LC("52").Total = UltSalarioMinimoPorTres + PrimaIMSS + GranTotal + PrimaIMSSAdicional2 + PrimaIMSSAdicional
                LC("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    

    '****************************************************************************************'
    ' CALCULO DEL DEDUCCION DE LOS VALES DE DESPENSA                                        '
    '****************************************************************************************'
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim LC As CLS_COLLECTION_CONCEPTOS

        Try
            LC = mCONCEPTOS
            '
            If LC("53").Capturado Then
                ' A captured 53 with Cap1 non-zero also overwrites 45's Total. A capture with Cap1
                ' equal to 0 leaves both concepts unchanged.
                If LC("53").Cap1 <> 0 Then
                    LC("53").Total = LC("53").Cap1
                    LC("45").Total = LC("53").Cap1
                End If
            Else
                ' When not captured, 53 mirrors 45's Total, so 45 must already be computed.
                LC("53").Total = LC("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


#End Region


#Region "CONCEPTOS DE PRESTAMOS"

    '****************************************************************************************'
    ' CALCULO DE FONDO DE AHORRO                                                            '
    ' PERIOCIDAD O CAPTURADA                                                                '
    '****************************************************************************************'
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim LC As CLS_COLLECTION_CONCEPTOS

        Try
            LC = mCONCEPTOS
            '
            If LC("54").Capturado Then
                ' A capture sets 54 and 54A to the same Cap1 but does not touch either Saldo.
                If LC("54").Cap1 <> 0 Then
                    LC("54").Total = LC("54").Cap1
                    LC("54A").Total = LC("54").Cap1
                End If
            Else
                ' When not captured, both the worker and company concepts take 42's Total, so 42
                ' must be computed first.
                LC("54").Total = LC("42").Total ' Fondo de Ahorro trabajador
                LC("54A").Total = LC("42").Total ' Fondo de Ahorro Empresa
                '
                If Not mANUALES("54") Is Nothing Then
                    ' Saldo is the annual accumulation plus this period. Example: 1200 accumulated
                    ' plus 100 gives 1300. Only 54's presence in mANUALES is tested; 54A is read
                    ' whenever 54 exists.
                    LC("54").Saldo = mANUALES("54").AcumuladoAnual + LC("54").Total
                    LC("54A").Saldo = mANUALES("54A").AcumuladoAnual + LC("54A").Total
                Else
                    LC("54").Saldo = LC("54").Total
                    LC("54A").Saldo = LC("54A").Total
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************'
    ' CALCULO DE LA PENSION ALIMENTICIA.                                                    '
    ' PERIOCIDAD O CAPTURADA                                                                '
    '****************************************************************************************'
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim LC As CLS_COLLECTION_CONCEPTOS
        Dim GL As CLS_PERIODO
        Dim TR As CLS_TRABAJADORc

        Try
            TR = mTRABAJADOR
            LC = mCONCEPTOS
            GL = mPERIODO
            '
            If LC("55").Capturado Then
                ' A captured pension takes Cap1 directly, even when it is 0.
                LC("55").Total = LC("55").Cap1
            Else
                ' LoadKardexBasico is called on the worker before the shared calculation runs.
                TR.LoadKardexBasico()
                ' The pension is computed from the period's PERC total and the 51, 51A and 52
                ' Totals, so those must be calculated before 55. The five trailing arguments are
                ' always passed as 0.
                LC("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TR.ClaveCompania, TR.Clave, GL.TipoNomina, GL.Clave, _
                                                             LC("PERC").Total, _
                                                             LC("51").Total, LC("51A").Total, LC("52").Total, _
                                                             0, 0, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************'
    ' CALCULO DEL DEDUCCION DEL CREDITO INFONAVIT                                           '
    ' LA DEDUCCION PUEDE SER DE TIPO VIVIENDA O FONACOT(ALIMENTICIO)                        '
    '****************************************************************************************'
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasBaseCalculoInfonavit As Double
        Dim dbDIASC As Integer
        Dim DiasMes As Integer = 0
        Dim filas() As DataRow
        Dim ValorPorciento As Double
        Dim DiasMesInfonavit As Double
        Dim PosibleDescontar As Double
        Dim AplicarDescuentoAjuste As Double
        Dim CREDITO_ACTUAL As CLS_CONCEPTO
        '
        Dim GL As CLS_PERIODO
        Dim AC As CLS_COLLECTION_CONCEPTOS
        Dim T As CLS_TRABAJADORc
        '

        Dim Sentencia As String
        Try
            GL = mPERIODO
            AC = mANUALES
            T = mTRABAJADOR
            '
            DiasMes = Date.DaysInMonth(GL.FechaInicial.Year, GL.FechaInicial.Month)

            CREDITO_ACTUAL = mCONCEPTOS("56")
            ' Verificar si el concepto de credito este capturado
            If CREDITO_ACTUAL.Capturado Then

                ' A captured credit takes Cap1, then Cap2, then Cap3, and otherwise 0. A worker
                ' who is neither captured nor marked AplicaInfonavit keeps the existing Total.
                If CREDITO_ACTUAL.Cap1 <> 0 Then
                    CREDITO_ACTUAL.Total = CREDITO_ACTUAL.Cap1
                ElseIf CREDITO_ACTUAL.Cap2 <> 0 Then

                    CREDITO_ACTUAL.Total = CREDITO_ACTUAL.Cap2
                ElseIf CREDITO_ACTUAL.Cap3 <> 0 Then
                    CREDITO_ACTUAL.Total = CREDITO_ACTUAL.Cap3
                Else
                    CREDITO_ACTUAL.Total = 0
                End If

            ElseIf mTRABAJADOR.AplicaInfonavit Then
                '
                ' QUITA DE LOS DIAS EL NUMERO DE FALTAS POR INCAPACIDAD O INASISTENCIA      '------
                If mTRABAJADOR.InfonavitProporcional Then
                    ' In proportional mode the starting days come from the worker. Each matching
                    ' absence row or incapacity row then removes one day.
                    DiasBaseCalculoInfonavit = mTRABAJADOR.DiasCalculoInfonavit
                    ' The filter covers absence types F, O, P, R and S, dated from the credit
                    ' start to the period's end, with dates written as dd/MM/yyyy.
                    Sentencia = "(cve146='" & _
                                             T.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format$(T.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format$(GL.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                             "(tipo IN ('F','O','P','R','S'))"
                    filas = gdtFALTAS.Select(Sentencia)


                    dbDIASC = filas.Length

                    Sentencia = "(CLAVE_TRABAJADOR='" & _
                                                 T.Clave.Trim & "') and " & _
                                                 "(FECHA>='" & Format$(T.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format$(GL.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                    ' The filter covers incapacity types I, M and T over the same date range.
                    ' Example: 30 days minus 2 absences and 1 incapacity gives 27, and the result
                    ' is floored at 0.
                    filas = gdtINCAPACIDADES.Select(Sentencia)


                    dbDIASC = dbDIASC + filas.Length
                    DiasBaseCalculoInfonavit = DiasBaseCalculoInfonavit - dbDIASC
                    If DiasBaseCalculoInfonavit <= 0 Then
                        DiasBaseCalculoInfonavit = 0
                    End If
                Else
                    ' The non-proportional path uses the period's paid-day concepts. Unlike the 52
                    ' calculation, it does not include DPXP.
                    DiasBaseCalculoInfonavit = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                End If
                '------------------------------------------------------------------------------

                DiasMesInfonavit = mTRABAJADOR.DiasTopeInfonavit


                ' TipoCredito 1 and 4 are percentage credits. TipoCredito 2 and 3 prorate a
                ' monthly amount over 30 days. Any other type leaves Total unchanged and
                ' PosibleDescontar at 0.
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                    ' Credits granted on or before the fixed cutoff date take their percentage
                    ' from the discount table. Later credits use ValorCredito directly as the
                    ' percentage.
                    If T.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                        Dim UltSalarioMinimo As Double
                        Dim PorcientoSuelInteg As Double
                        Dim filas3() As DataRow

                        UltSalarioMinimo = CDbl(GetSalarioMinimo_(T, GL))

                        ' The wage is expressed as a multiple of the minimum wage. Example:
                        ' SueldoIntegrado 300 with a minimum of 100 gives 3, which matches the row
                        ' where Rango_inferior < 3 ≤ Rango_superior.
                        PorcientoSuelInteg = T.SueldoIntegrado / UltSalarioMinimo
                        filas3 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & PorcientoSuelInteg & " AND Rango_superior >= " & PorcientoSuelInteg)


                        ' If no table row matches, ValorPorciento stays 0 and so does the credit.
                        If filas3.Length > 0 Then
                            ' ValorCredito 20, 25 or 30 selects the matching column. Any other
                            ' value is used as the percentage itself.
                            If T.ValorCredito = 20 Then
                                ValorPorciento = filas3(0)("20%")
                            ElseIf T.ValorCredito = 25 Then
                                ValorPorciento = filas3(0)("25%")
                            ElseIf T.ValorCredito = 30 Then
                                ValorPorciento = filas3(0)("30%")
                            Else
                                ValorPorciento = T.ValorCredito
                            End If
                        End If
                    Else
                        ValorPorciento = mTRABAJADOR.ValorCredito
                    End If

                    ' Example: 20 percent, SueldoIntegrado 300 and 15 days gives 20×300×15/100 =
                    ' 900. The month cap uses the same percentage over DiasMesInfonavit.
                    CREDITO_ACTUAL.Total = ValorPorciento * (mTRABAJADOR.SueldoIntegrado * DiasBaseCalculoInfonavit) / 100
                    PosibleDescontar = (mTRABAJADOR.SueldoIntegrado * DiasMesInfonavit) * (ValorPorciento / 100)
                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                    ' A fixed monthly amount is prorated over 30 days. Example: 600 over 15 days
                    ' gives 300, and the month cap is 600/30×DiasMesInfonavit.
                    CREDITO_ACTUAL.Total = (mTRABAJADOR.ValorCredito / 30) * (DiasBaseCalculoInfonavit)

                    PosibleDescontar = mTRABAJADOR.ValorCredito
                    PosibleDescontar = (PosibleDescontar / 30) * (DiasMesInfonavit)

                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                    Dim SalarioMinimoDF As Double

                    SalarioMinimoDF = gPARAMS02.SalarioMinimoDf

                    ' The monthly amount is ValorCredito minimum wages. Example: SalarioMinimoDf
                    ' 100, ValorCredito 20 and 15 days gives 2000/30×15 ≈ 1000.
                    CREDITO_ACTUAL.Total = SalarioMinimoDF * mTRABAJADOR.ValorCredito / 30 * (DiasBaseCalculoInfonavit)

                    PosibleDescontar = SalarioMinimoDF * mTRABAJADOR.ValorCredito

                    PosibleDescontar = (PosibleDescontar / 30) * (DiasMesInfonavit)
                End If


                ' At month end a positive credit is topped up to the full-month amount. Captured
                ' credits never get here.
                If GL.IsMesFin Then
                    'Agrega el ajuste de este calculo '
                    If CREDITO_ACTUAL.Total > 0 Then

                        ' The shortfall is the full-month amount minus what was already deducted
                        ' this month and this period. Example: 1800 − (800 + 900) = 100, which is
                        ' stored in Cap3 and added to Total. A shortfall of 0 or less changes
                        ' nothing.
                        AplicarDescuentoAjuste = PosibleDescontar - (AC("56").AcumuladoMensual + CREDITO_ACTUAL.Total)

                        If AplicarDescuentoAjuste > 0 Then
                            CREDITO_ACTUAL.Cap3 = AplicarDescuentoAjuste
                            CREDITO_ACTUAL.Total = CREDITO_ACTUAL.Total + AplicarDescuentoAjuste
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************'
    ' AJUSTE DEL CREDITO INFONAVIT                                                          '
    '****************************************************************************************'
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim LC As CLS_COLLECTION_CONCEPTOS

        Try
            LC = mCONCEPTOS
            ' The first non-zero of Cap1, Cap2 and Cap3 becomes 56A's Total. When all three are 0,
            ' the previous Total is kept.
            If LC("56A").Cap1 <> 0 Then
                LC("56A").Total = LC("56A").Cap1
            ElseIf LC("56A").Cap2 <> 0 Then
                LC("56A").Total = LC("56A").Cap2
            ElseIf LC("56A").Cap3 <> 0 Then
                LC("56A").Total = LC("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************'
    ' COMPLEMENTO DEL CREDITO INFONAVIT                                                     '
    '****************************************************************************************'
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim LC As CLS_COLLECTION_CONCEPTOS

        Try
            '
            LC = mCONCEPTOS
            '
            If LC("56C").Cap1 <> 0 Then
                ' 56C follows the same rule: the first non-zero capture becomes the Total, and if
                ' none is non-zero the Total is left as it was.
                LC("56C").Total = LC("56C").Cap1
            ElseIf LC("56C").Cap2 <> 0 Then
                LC("56C").Total = LC("56C").Cap2
            ElseIf LC("56C").Cap3 <> 0 Then
                LC("56C").Total = LC("56C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region


#Region "CONCEPTOS DE DEDUCCIONES"

    '****************************************************************************************'
    ' CALCULO DE LA CUOTA SINDICAL                                                          '
    '****************************************************************************************'
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Dim LC As CLS_COLLECTION_CONCEPTOS
        Dim GL As CLS_PERIODO

        Try
            LC = mCONCEPTOS
            GL = mPERIODO
            '
            If LC("58").Capturado Then
                ' A captured 58 takes Cap1, or 0 when Cap1 is 0.
                If LC("58").Cap1 <> 0 Then
                    LC("58").Total = LC("58").Cap1
                Else
                    LC("58").Total = 0
                End If

            ElseIf GL.IsMesFin Then
                ' When not captured, the fixed union fee is charged only in month-end periods, to
                ' workers whose CategoriaFactor is "S" and whose concept 01 is positive. Otherwise
                ' Total is left untouched.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And LC("01").Total > 0 Then
                    LC("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************'
    ' CUOTA DE INSCRIPCION                                                                  '
    '****************************************************************************************'
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim LC As CLS_COLLECTION_CONCEPTOS

        Try
            LC = mCONCEPTOS
            '
            If LC("58A").Capturado Then
                ' A captured 58A takes Cap1, or 0 when Cap1 is 0.
                If LC("58A").Cap1 <> 0 Then
                    LC("58A").Total = LC("58A").Cap1
                Else
                    LC("58A").Total = 0
                End If

            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                ' When not captured, the enrolment fee is set for an "S" worker whose annual PERC
                ' accumulation is still 0. Any other worker keeps the existing Total.
                LC("58A").Total = gPARAMS02.InscripcionSindical
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************'
    ' CUOTA EXTRAORDINARIA                                                                  '
    '****************************************************************************************'
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim LC As CLS_COLLECTION_CONCEPTOS
        Dim GL As CLS_PERIODO

        Try
            LC = mCONCEPTOS
            GL = mPERIODO
            '
            LC("58B").Total = 0
            ' Total is reset first, so an uncaptured 58B always ends at 0. A captured one ends at
            ' Cap1.
            If LC("58B").Capturado Then
                If LC("58B").Cap1 <> 0 Then
                    LC("58B").Total = LC("58B").Cap1
                Else
                    LC("58B").Total = 0
                End If
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************'
    ' CALCULO DEL DESCUENTO DEL COMEDOR.                                                    '
    '****************************************************************************************'
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dbDIASLAB As Integer
        Dim USOCOMEDOR As String
        Dim TOPE As Double
        Dim filas() As DataRow
        Dim LC As CLS_COLLECTION_CONCEPTOS
        Dim GL As CLS_PERIODO
        Dim TR As CLS_TRABAJADORc
        Dim SALARIO_MINIMO As Double
        '
        Try
            LC = mCONCEPTOS
            TR = mTRABAJADOR
            GL = mPERIODO
            '
            SALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            TOPE = SALARIO_MINIMO * 2 * 1.2
            '
            If LC("59").Capturado Then
                ' A captured 59 takes Cap1, or 0 when Cap1 is 0.
                If LC("59").Cap1 <> 0 Then
                    LC("59").Total = LC("59").Cap1
                Else
                    LC("59").Total = 0
                End If

            Else
                ' If the worker has no row in gdtDATOsEXTRAS, USOCOMEDOR stays empty. An empty
                ' value is not "N", so the discount still applies.
                USOCOMEDOR = ""
                filas = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TR.Clave.Trim & "'")
                If filas.Length > 0 Then
                    USOCOMEDOR = filas(0)("USO_COMEDOR")
                End If


                ' CALCULA EL GASTO POR USO DE COMEDOR                                                   '
                If gPARAMS02.DescuentoComedor And (LC("PERC").Total > 0) And Mid(USOCOMEDOR.Trim.ToUpper, 1, 1) <> "N" Then
                    ' The charge requires DescuentoComedor to be set, a positive PERC total and a
                    ' USO_COMEDOR whose first letter, after trimming and uppercasing, is not "N".
                    ' The days counted are DVIG, DPEND and SEPD.
                    dbDIASLAB = LC("DVIG").Total + LC("DPEND").Total + LC("SEPD").Total
                    ' Subtracts 1 day when TipoNomina is 1 and 2 days otherwise. Example: 15 days
                    ' under TipoNomina 2 leaves 13.
                    dbDIASLAB = dbDIASLAB - IIf(GL.TipoNomina = 1, 1, 2)
                    ' Charges Alimentos per remaining day, so 13 days give 13×Alimentos. A count
                    ' of 0 or less gives 0.
                    LC("59").Total = IIf(dbDIASLAB > 0, gPARAMS02.Alimentos * dbDIASLAB, 0)
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
        '
        '
    End Function


    '****************************************************************************************'
    ' SEGURO DE VIDA                                                                        '
    '****************************************************************************************'
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim LC As CLS_COLLECTION_CONCEPTOS

        Try
            LC = mCONCEPTOS
            ' Total is reset first, so an uncaptured 60A always ends at 0. A captured one ends at
            ' Cap1, or 0 when Cap1 is 0.
            LC("60A").Total = 0
            If LC("60A").Capturado Then
                If LC("60A").Cap1 <> 0 Then
                    LC("60A").Total = LC("60A").Cap1
                Else
                    LC("60A").Total = 0
                End If

            Else
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************'
    ' ANTICIPO DE SUELDO                                                                    '
    '****************************************************************************************'
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TR As CLS_TRABAJADORc
        Dim LC As CLS_COLLECTION_CONCEPTOS

        Try
            TR = mTRABAJADOR
            LC = mCONCEPTOS


            ' Computed whether or not the concept is captured: Cap1 days of daily wage plus the
            ' amount in Cap2. Example: SueldoDiario 200, Cap1 3 and Cap2 50 gives 650.
            LC("61").Total = TR.SueldoDiario * LC("61").Cap1 + LC("61").Cap2


        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
