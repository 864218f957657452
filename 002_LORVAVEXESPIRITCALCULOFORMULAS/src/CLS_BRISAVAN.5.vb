' Payroll deduction formulas, each reading and writing entries of the concept collection it is
' given, keyed by codes such as "52", "53" or "60", and setting the target concept's Total. Most
' follow one pattern: a non-zero captured amount in Cap1, Cap2 or Cap3 wins; otherwise a rule
' computes the value from the worker's type, global parameters in gPARAMS02, rate rows in
' dbPORCIMSS or balance rows. Several formulas read the Totals of other concepts (for example
' "PGR3", "DIAS", "DVIG", "DPEND", "40", "41"), so those must already be computed before these
' run. Each method catches its own exceptions and shows them in a message box instead of passing
' them up, so a failure leaves the concept as it stood at that point.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_BRISAVAN : Implements I_FORMULARIO

    ''' <summary>
    ''' Applies an effective tax rate to concept "PGR3" and stores the result in "51C". It builds a
    ''' monthly base as daily wage times days in the month, asks CLS_IMPUESTOS.CalculoReglamento113_
    ''' for the tax on that base, and divides ISPT by the base. For example, a daily wage of 300 in
    ''' a 30-day month gives a base of 9000. If ISPT comes back as 900, the rate is 0.1, and a PGR3
    ''' total of 5000 yields 500.
    ''' </summary>
    Public Function d_51C_ISR_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Formula oficial de Torvitix
        '22/02/2012
        Dim lvSalarioBaseCotizacion As Double
        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lvISRGravable3 As Double
        Dim lvDiasMes As Integer
        Dim lvPorcentaje As Double
        Dim lvISR51C As Double

        ' A fresh CLS_IMPUESTOS instance is created on each call, so no tax state carries over
        ' from one worker to the next.
        Dim lvImpuestos As New CLS_IMPUESTOS
        Try

            With mTRABAJADOR

                lvConceptos = mCONCEPTOS

                ' The month length comes from the period's start date. A period that crosses into
                ' the next month therefore uses the first month's length, for example 28 or 29 for
                ' a period starting in February.
                lvDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                lvSalarioBaseCotizacion = .SueldoDiario * lvDiasMes

                lvImpuestos.CalculoReglamento113_(lvSalarioBaseCotizacion)

                ' ISPT is read from the same instance after the call above, so the call must stay
                ' before this division.
                lvPorcentaje = lvImpuestos.ISPT / lvSalarioBaseCotizacion

            End With


            ' Any exception from here on is caught below, and "51C" then keeps whatever Total it
            ' already had.
            lvISRGravable3 = lvConceptos("PGR3").Total

            lvISR51C = lvISRGravable3 * lvPorcentaje

            lvConceptos("51C").Total = lvISR51C

        Catch ex As Exception
            MessageBox.Show("CLS_OBBEREN.d_51C_REGLAMENTO_79 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes employer contribution "52". A non-zero Cap1, then Cap2, then Cap3 overrides
    ''' everything, and a daily wage at or below the minimum base gives 0. Otherwise five parts are
    ''' summed from the integrated wage, percentage rates from the newest dbPORCIMSS row and a day
    ''' count, and "52A" is reset to 0.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lvDiasIMSS As Integer
        Dim lvDiasEnfermedad As Integer
        Dim lvDiasMaternidad As Integer
        Dim lvPasivoAdicional As Double
        Dim lvVacaciones As Double
        Dim lvSalarioMinimoDf As Double
        Dim lvBaseMinima As Double
        Dim lvImss As Double
        Dim lvSBC As Double
        Dim lvIncapacidad As Double
        Dim lvRetiro As Double
        Dim lvImssPatronal As Double
        Dim lvInfonavit As Double
        Dim lvCreditoInfonavit As Double
        Dim lvTasaImssPatronalCP As Double
        Dim lvTasaImssPatronalRT As Double
        Dim lvTasaImssPatronalCV As Double
        Dim lvTasaImssPatronalIV As Double
        Dim DrPORCIMSS As DataRow

        Dim lvPeriodo As CLS_PERIODO
        Dim lvTRABAJADOR As CLS_TRABAJADORc

        Dim dRows1() As DataRow
        Dim lvCVVigente As Integer
        Dim lvCVSTopVigente As Integer


        Try


            lvConceptos = mCONCEPTOS
            lvPeriodo = mPERIODO
            lvTRABAJADOR = mTRABAJADOR
            lvSalarioMinimoDf = gPARAMS02.SalarioMinimoDf
            ' The minimum base for this worker and period. Only SueldoDiario is compared with it,
            ' while the parts below are priced on SueldoIntegrado.
            lvBaseMinima = GetSalarioMinimo_(lvTRABAJADOR, lvPeriodo)

            If lvConceptos("52").Cap1 <> 0 Then
                lvConceptos("52").Total = lvConceptos("52").Cap1

            ElseIf lvConceptos("52").Cap2 <> 0 Then
                lvConceptos("52").Total = lvConceptos("52").Cap2

            ElseIf lvConceptos("52").Cap3 <> 0 Then
                lvConceptos("52").Total = lvConceptos("52").Cap3

            ElseIf lvTRABAJADOR.SueldoDiario <= lvBaseMinima Then
                ' The test includes equality, so a daily wage exactly equal to the minimum base
                ' also gives 0. On this path "52A" keeps its prior value.
                lvConceptos("52").Total = 0

            Else
                lvPasivoAdicional = (lvConceptos("DIAS").Total * lvConceptos("21").Total + lvConceptos("30").Total) / 365
                lvVacaciones = (lvConceptos("10").Total + lvConceptos("19").Total + lvConceptos("18").Total + lvConceptos("17").Total + lvConceptos("45").Total) / lvTRABAJADOR.DiasTrabajados

                ' Every percentage-based part below uses the integrated daily wage as its base,
                ' not SueldoDiario.
                lvSBC = lvTRABAJADOR.SueldoIntegrado

                ' The rate row chosen is the newest one dated on or before the period's final
                ' date. With no matching row every rate stays 0, so every part below is 0 and
                ' the total is 0.
                dRows1 = dbPORCIMSS.Select("FECHA <='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                If dRows1.Length > 0 Then
                    DrPORCIMSS = dRows1(0)
                    ' Each column falls back to 0 when it is DBNull. The rate columns are divided
                    ' by 100 later. The cvst and ivst values are stored in Integer variables, so
                    ' any fraction is rounded, and they serve as multiples of the minimum wage for
                    ' the caps further down.
                    lvCreditoInfonavit = IIf(IsDBNull(DrPORCIMSS("cpt")) = False, DrPORCIMSS("cpt"), 0)
                    lvTasaImssPatronalCP = IIf(IsDBNull(DrPORCIMSS("pdt")) = False, DrPORCIMSS("pdt"), 0)
                    lvTasaImssPatronalRT = IIf(IsDBNull(DrPORCIMSS("crpt")) = False, DrPORCIMSS("crpt"), 0)
                    lvTasaImssPatronalIV = IIf(IsDBNull(DrPORCIMSS("ivt")) = False, DrPORCIMSS("ivt"), 0)
                    lvTasaImssPatronalCV = IIf(IsDBNull(DrPORCIMSS("cvt")) = False, DrPORCIMSS("cvt"), 0)
                    lvCVVigente = IIf(IsDBNull(DrPORCIMSS("cvst")) = False, DrPORCIMSS("cvst"), 0)
                    lvCVSTopVigente = IIf(IsDBNull(DrPORCIMSS("ivst")) = False, DrPORCIMSS("ivst"), 0)
                End If

                'calculo de dias que se van a pagar IMMS
                If lvPeriodo.IsMesFin = True And lvPeriodo.Dias <> 15 And Mid(lvTRABAJADOR.TipoTrabajador, 1, 1) = "C" Then
                    ' For a month-end period that is not 15 days long, and a worker whose type
                    ' starts with "C", the gap from 15 is subtracted. With DVIG 10, DPEND 0, DIAS
                    ' 0 and a 13-day period, the count becomes 10 - (15 - 13) = 8. A 16-day period
                    ' gives 15 - 16 = -1, so one day is added instead.
                    lvDiasIMSS = lvConceptos("DVIG").Total + lvConceptos("DPEND").Total + lvConceptos("DIAS").Total - (15 - lvPeriodo.Dias)
                Else
                    ' In every other case the paid days are the plain sum of the DVIG, DPEND and
                    ' DIAS totals.
                    lvDiasIMSS = lvConceptos("DVIG").Total + lvConceptos("DPEND").Total + lvConceptos("DIAS").Total
                End If

                ' DAUS days are added to the day count of the first three parts only. The two
                ' capped parts below use lvDiasIMSS alone.
                lvDiasEnfermedad = lvConceptos("DAUS").Total
                lvDiasMaternidad = lvConceptos("DINCAP").Total

                ' Only the integrated wage above three minimum wages is charged at the cpt rate.
                ' For example, SBC 500, minimum 100, rate 1.1 and 10 days give (500 - 300) * 0.011
                ' * 10 = 22. A wage below three minimums produces a negative value, which the next
                ' line clamps to 0.
                lvIncapacidad = (lvSBC - lvSalarioMinimoDf * 3) * (lvCreditoInfonavit / 100) * (lvDiasIMSS + lvDiasEnfermedad)

                If lvIncapacidad < 0 Then lvIncapacidad = 0

                ' Retiro and ImssPatronal charge the full SBC, at the pdt and crpt rates
                ' respectively, over the same day count including DAUS.
                lvRetiro = lvSBC * (lvTasaImssPatronalCP / 100) * (lvDiasIMSS + lvDiasEnfermedad)

                lvImssPatronal = lvSBC * (lvTasaImssPatronalRT / 100) * (lvDiasIMSS + lvDiasEnfermedad)

                'calcula el salario base de cotizacion segun el sueldo integrado
                'para obtener el iv patronal

                If lvTRABAJADOR.SueldoIntegrado >= lvCVSTopVigente * lvSalarioMinimoDf Then
                    ' The ivt part is capped. Once the integrated wage reaches ivst minimum wages,
                    ' the base becomes exactly that cap: with a minimum of 100 and ivst 25 the cap
                    ' is 2500, so a wage of 3000 is charged as 2500 * rate * days. If ivst is 0
                    ' the cap is 0, every wage takes this branch, and the part is 0.
                    lvInfonavit = lvSalarioMinimoDf * lvCVSTopVigente * (lvTasaImssPatronalIV / 100) * lvDiasIMSS
                Else
                    lvInfonavit = lvTRABAJADOR.SueldoIntegrado * (lvTasaImssPatronalIV / 100) * lvDiasIMSS
                End If

                If lvTRABAJADOR.SueldoIntegrado >= lvCVVigente * lvSalarioMinimoDf Then
                    ' Same capping for the cvt part, using cvst as the multiple. A wage below the
                    ' cap is charged on its own value, for example 1500 * rate * days. A cvst of 0
                    ' likewise makes this part 0.
                    lvImss = lvSalarioMinimoDf * lvCVVigente * (lvTasaImssPatronalCV / 100) * lvDiasIMSS
                Else
                    lvImss = lvTRABAJADOR.SueldoIntegrado * (lvTasaImssPatronalCV / 100) * lvDiasIMSS
                End If

                If lvIncapacidad < 0 Then lvIncapacidad = 0

                ' The Total is the plain sum of the five parts. "52A" is cleared only on this
                ' computed path, so the captured and below-minimum branches leave it untouched.
                lvConceptos("52").Total = lvIncapacidad + lvRetiro + lvImssPatronal + lvInfonavit + lvImss
                lvConceptos("52A").Total = 0

            End If


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Sets union dues "53". A captured concept takes Cap1, or 0 when Cap1 is 0. Otherwise a worker
    ''' whose trimmed type starts with "S" gets the fixed CuotaSindicalMonto. Any other uncaptured
    ''' worker keeps the Total the concept already had, since no branch assigns it.
    ''' </summary>
    Public Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS
        'Formula oficial de Torvitix
        'Julio 2012
        Try

            lvConceptos = mCONCEPTOS

            If lvConceptos("53").Capturado Then

                If lvConceptos("53").Cap1 <> 0 Then

                    lvConceptos("53").Total = lvConceptos("53").Cap1

                Else

                    lvConceptos("53").Total = 0

                End If

            ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then

                lvConceptos("53").Total = gPARAMS02.CuotaSindicalMonto

            End If

        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try


        Return Nothing
    End Function

    ''' <summary>
    ''' Dues variant with no automatic amount. A captured concept takes Cap1, or 0 when Cap1 is 0,
    ''' and every uncaptured case is set to 0 whatever the worker type.
    ''' </summary>
    Public Function d_53_CUOTA_SINDICAL_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS
        'Formula oficial de Torvitix
        'Julio 2012
        Try

            lvConceptos = mCONCEPTOS

            If lvConceptos("53").Capturado Then

                If lvConceptos("53").Cap1 <> 0 Then

                    lvConceptos("53").Total = lvConceptos("53").Cap1

                Else

                    lvConceptos("53").Total = 0

                End If
            Else
                lvConceptos("53").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Sets meal deduction "54". A captured concept takes Cap1, or 0. Otherwise, when the daily
    ''' wage exceeds the limit and the DescuentoComedor parameter is on, the deduction equals
    ''' concepts "40" plus "41", which must already be computed. In all other cases the Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_54_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS

        Dim lvTRABAJADOR As CLS_TRABAJADORc
        Dim lvPeriodo As CLS_PERIODO
        Dim lvSueldoMinimoDF As Double
        Dim lvLimite As Double
        Dim lvDiasIMSS As Integer

        Try

            lvConceptos = mCONCEPTOS
            lvTRABAJADOR = mTRABAJADOR
            lvPeriodo = mPERIODO
            lvSueldoMinimoDF = gPARAMS02.SalarioMinimoDf

            ' The limit is 2.4 times the minimum wage, so a minimum of 100 gives 240. Because the
            ' test below is strict, a daily wage of exactly 240 gets no deduction.
            lvLimite = lvSueldoMinimoDF * 2 * 1.2

            If lvConceptos("54").Capturado Then

                If lvConceptos("54").Cap1 <> 0 Then
                    lvConceptos("54").Total = lvConceptos("54").Cap1
                Else
                    lvConceptos("54").Total = 0
                End If
            Else

                'SI el trabajador tiene más de 2 SMGVDF, se le realizar el descuento
                If lvTRABAJADOR.SueldoDiario > lvLimite AndAlso gPARAMS02.DescuentoComedor = True Then

                    lvDiasIMSS = lvConceptos("DVIG").Total + lvConceptos("DPEND").Total

                    lvConceptos("54").Total = lvConceptos("40").Total + lvConceptos("41").Total

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_54_ALIMENTOS_() : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Salary advance "55" has no computed rule. The first non-zero of Cap1, Cap2 and Cap3 becomes
    ''' the Total, and when all three are 0 the Total is not assigned at all.
    ''' </summary>
    Public Function d_55_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lvTrabajador As CLS_TRABAJADORc
        'Formula oficial de Torvitix
        'Julio 2012
        Try

            lvTrabajador = mTRABAJADOR
            lvConceptos = mCONCEPTOS

            If lvConceptos("55").Cap1 <> 0 Then

                lvConceptos("55").Total = lvConceptos("55").Cap1

            ElseIf lvConceptos("55").Cap2 <> 0 Then

                lvConceptos("55").Total = lvConceptos("55").Cap2


            ElseIf lvConceptos("55").Cap3 <> 0 Then

                lvConceptos("55").Total = lvConceptos("55").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_55_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Extraordinary fee "56". Captured amounts take precedence in the order Cap1, Cap2, Cap3. With
    ''' none, a worker whose trimmed type starts with "S" gets a fixed 2, written here rather than
    ''' read from gPARAMS02. Other workers keep their existing Total.
    ''' </summary>
    Public Function d_56_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS

        Dim lvPeriodo As CLS_PERIODO
        Dim lvTrabajador As CLS_TRABAJADORc
        Try

            lvTrabajador = mTRABAJADOR
            lvPeriodo = mPERIODO
            lvConceptos = mCONCEPTOS

            If lvConceptos("56").Cap1 <> 0 Then

                lvConceptos("56").Total = lvConceptos("56").Cap1

            ElseIf lvConceptos("56").Cap2 <> 0 Then

                lvConceptos("56").Total = lvConceptos("56").Cap2

            ElseIf lvConceptos("56").Cap3 <> 0 Then

                lvConceptos("56").Total = lvConceptos("56").Cap3

            ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                lvConceptos("56").Total = 2
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CUOTA_EXTRAORDINARIA_() : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as concept "55", applied to "56A". With no capture the
    ''' Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            lvConceptos = mCONCEPTOS

            If lvConceptos("56A").Cap1 <> 0 Then

                lvConceptos("56A").Total = lvConceptos("56A").Cap1

            ElseIf lvConceptos("56A").Cap2 <> 0 Then

                lvConceptos("56A").Total = lvConceptos("56A").Cap2

            ElseIf lvConceptos("56A").Cap3 <> 0 Then

                lvConceptos("56A").Total = lvConceptos("56A").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Union registration fee "58A". A captured concept takes Cap1, or 0. Otherwise the fee is
    ''' charged when all three hold: the last movement is "A" or "R" in any case, the trimmed type
    ''' is exactly "SA" or "SB", and either the movement date lies within the period (both ends
    ''' inclusive) or DPEND is positive.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lvManuales As CLS_COLLECTION_CONCEPTOS

        'Formula oficial de Torvitix
        'Octubre 2012

        Try

            lvConceptos = mCONCEPTOS
            lvManuales = mANUALES

            If lvConceptos("58A").Capturado Then

                If lvConceptos("58A").Cap1 <> 0 Then

                    lvConceptos("58A").Total = lvConceptos("58A").Cap1

                Else

                    lvConceptos("58A").Total = 0

                End If

            ElseIf IsNothing(mTRABAJADOR.UltimoMovimiento) = False AndAlso (mTRABAJADOR.UltimoMovimiento.ToUpper = "A" Or mTRABAJADOR.UltimoMovimiento.ToUpper = "R") _
                    And (mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB") _
                        And ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or lvConceptos("DPEND").Total > 0) Then
                ' And binds tighter than AndAlso, so the whole And chain sits to the right of the
                ' null test and ToUpper is never called on a missing movement. Inside the chain,
                ' And and Or do not short-circuit, so every comparison and the DPEND lookup are
                ' evaluated.
                lvConceptos("58A").Total = gPARAMS02.InscripcionSindical

            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Petty cash loan "60". A captured concept takes Cap1, or 0. Otherwise Total and Saldo are
    ''' built from balance rows keyed "60". When a row's balance exceeds its installment, the
    ''' installment is deducted and the difference remains; otherwise the whole balance is deducted.
    ''' For example, Saldo 1000 with Descuento 300 adds 300 to Total and 700 to Saldo, while Saldo
    ''' 200 with Descuento 300 adds 200 and 0.
    ''' </summary>
    Public Function d_60_PRESTAMO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '21/02/2016
        'se realiza prestamo de caja chica

        Dim lvPrestamo As Double
        Dim lvSaldo As CLS_SALDOS

        Try

            If mCONCEPTOS("60").Capturado Then

                If mCONCEPTOS("60").Cap1 <> 0 Then

                    mCONCEPTOS("60").Total = mCONCEPTOS("60").Cap1

                Else

                    mCONCEPTOS("60").Total = 0

                End If

            Else 'Si no está capturado, se asigna el saldo

                ' Resetting first makes the loop accumulate from zero. A null mSALDOS, or no
                ' matching rows, leaves both values at 0.
                mCONCEPTOS("60").Total = 0
                mCONCEPTOS("60").Saldo = 0

                If mSALDOS IsNot Nothing Then

                    For Each lvSaldo In mSALDOS

                        If lvSaldo.ClaveConcepto = "60" Then

                            ' A balance equal to its installment gives 0 here and takes the
                            ' full-balance branch: the whole Saldo is deducted and nothing
                            ' remains.
                            lvPrestamo = lvSaldo.Saldo - lvSaldo.Descuento

                            ' Total and Saldo both add up every matching balance row.
                            mCONCEPTOS("60").Total += IIf(lvPrestamo > 0, lvSaldo.Descuento, lvSaldo.Saldo)

                            mCONCEPTOS("60").Saldo += IIf(lvPrestamo > 0, lvPrestamo, 0)

                        End If

                    Next

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_60_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule for "60B". With no capture the Total is not assigned.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS
        'Formula oficial de Torvitix
        'Julio 2012
        Try

            lvConceptos = mCONCEPTOS

            If lvConceptos("60B").Cap1 <> 0 Then

                lvConceptos("60B").Total = lvConceptos("60B").Cap1

            ElseIf lvConceptos("60B").Cap2 <> 0 Then

                lvConceptos("60B").Total = lvConceptos("60B").Cap2

            ElseIf lvConceptos("60B").Cap3 <> 0 Then

                lvConceptos("60B").Total = lvConceptos("60B").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Life insurance "61", only for the ten worker types listed. The first non-zero of Cap1, Cap2
    ''' and Cap3 is used, otherwise the SeguroVidaSindicato parameter. Any other type, including an
    ''' "S" type not in the list, is set to 0.
    ''' </summary>
    Public Function d_61_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lvTrabajador As CLS_TRABAJADORc
        'Formula oficial de Torvitix
        'Julio 2012
        Try

            lvConceptos = mCONCEPTOS
            lvTrabajador = mTRABAJADOR

            If lvTrabajador.TipoTrabajador.Trim = "SA" Or lvTrabajador.TipoTrabajador.Trim = "SAA" Or lvTrabajador.TipoTrabajador.Trim = "SAB" Or lvTrabajador.TipoTrabajador.Trim = "SB" _
             Or lvTrabajador.TipoTrabajador.Trim = "SBA" Or lvTrabajador.TipoTrabajador.Trim = "SBB" Or lvTrabajador.TipoTrabajador.Trim = "SBD" Or lvTrabajador.TipoTrabajador.Trim = "SBE" _
             Or lvTrabajador.TipoTrabajador.Trim = "SBF" Or lvTrabajador.TipoTrabajador.Trim = "SBG" Then


                If lvConceptos("61").Cap1 <> 0 Then

                    lvConceptos("61").Total = lvConceptos("61").Cap1

                ElseIf lvConceptos("61").Cap2 <> 0 Then

                    lvConceptos("61").Total = lvConceptos("61").Cap2

                ElseIf lvConceptos("61").Cap3 <> 0 Then

                    lvConceptos("61").Total = lvConceptos("61").Cap3
                Else
                    lvConceptos("61").Total = gPARAMS02.SeguroVidaSindicato

                End If
            Else

                lvConceptos("61").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("d_61_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Same type list and capture order as d_61_SEG_VIDA_CONFI_, but with no capture the Total is 0
    ''' instead of the parameter amount.
    ''' </summary>
    Public Function d_61_SEG_VIDA_CONFI_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lvTrabajador As CLS_TRABAJADORc
        'Formula oficial de Torvitix
        'Julio 2012
        Try

            lvConceptos = mCONCEPTOS
            lvTrabajador = mTRABAJADOR

            If lvTrabajador.TipoTrabajador.Trim = "SA" Or lvTrabajador.TipoTrabajador.Trim = "SAA" Or lvTrabajador.TipoTrabajador.Trim = "SAB" Or lvTrabajador.TipoTrabajador.Trim = "SB" _
             Or lvTrabajador.TipoTrabajador.Trim = "SBA" Or lvTrabajador.TipoTrabajador.Trim = "SBB" Or lvTrabajador.TipoTrabajador.Trim = "SBD" Or lvTrabajador.TipoTrabajador.Trim = "SBE" _
             Or lvTrabajador.TipoTrabajador.Trim = "SBF" Or lvTrabajador.TipoTrabajador.Trim = "SBG" Then


                If lvConceptos("61").Cap1 <> 0 Then

                    lvConceptos("61").Total = lvConceptos("61").Cap1

                ElseIf lvConceptos("61").Cap2 <> 0 Then

                    lvConceptos("61").Total = lvConceptos("61").Cap2

                ElseIf lvConceptos("61").Cap3 <> 0 Then

                    lvConceptos("61").Total = lvConceptos("61").Cap3
                Else
                    lvConceptos("61").Total = 0

                End If
            Else

                lvConceptos("61").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("d_61_SEG_VIDA_CONFI_F_() : " & ex.Message)
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' Broader life insurance rule. Captured amounts win in the order Cap1, Cap2, Cap3; otherwise
    ''' any worker whose trimmed type starts with "S" gets SeguroVidaSindicato. Other workers keep
    ''' their existing Total, unlike the two list-based variants above, which set 0.
    ''' </summary>
    Public Function d_61_SEGURO_DE_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lvConceptos As CLS_COLLECTION_CONCEPTOS

        Dim lvPeriodo As CLS_PERIODO
        Dim lvTrabajador As CLS_TRABAJADORc

        Try
            lvTrabajador = mTRABAJADOR
            lvPeriodo = mPERIODO
            lvConceptos = mCONCEPTOS

            If lvConceptos("61").Cap1 <> 0 Then

                lvConceptos("61").Total = lvConceptos("61").Cap1

            ElseIf lvConceptos("61").Cap2 <> 0 Then

                lvConceptos("61").Total = lvConceptos("61").Cap2

            ElseIf lvConceptos("61").Cap3 <> 0 Then

                lvConceptos("61").Total = lvConceptos("61").Cap3

            ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                lvConceptos("61").Total = gPARAMS02.SeguroVidaSindicato
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_SEGURO_DE_VIDA_() : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Deduction "62" comes only from Cap1, or 0 when Cap1 is 0. Capturado is not checked, so an
    ''' uncaptured concept is also reset to 0, and Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try


            If mCONCEPTOS("62").Cap1 <> 0 Then

                mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1

            Else

                mCONCEPTOS("62").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings fund "62". A captured concept takes Cap1, or 0, and an uncaptured concept keeps its
    ''' Total. Unlike d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_, the Capturado flag gates every
    ''' assignment here.
    ''' </summary>
    Public Function d_62_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '08/03/2016

        Try

            If mCONCEPTOS("62").Capturado Then

                If mCONCEPTOS("62").Cap1 <> 0 Then

                    mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1

                Else

                    mCONCEPTOS("62").Total = 0

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_62_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try

    End Function

End Class
