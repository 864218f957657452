' Computes tax-related payroll amounts for one worker and period by reading and writing entries of
' the concept collection, keyed by strings such as "PGR1", "IMP1", "51" and "51B". Results are
' written into the Total, Saldo, Exento and Gravado of those entries, not returned. Most computed
' Totals can be replaced by captured values, where the first nonzero of Cap1, Cap2 and Cap3 wins.
' The methods depend on each other through the shared entries: d_51F_IVA_RETENIDO_ reads the 51J
' total, d_51x_REGLAMENTO_86_ reads 890Z and 590Z and may zero the 51, 51A, IMP1 and CRED totals
' that d_51_ISPT_SA_ fills, and 51B, 51C, 51D and 51E are each written by more than one method, so
' the call order decides the final values. Each method catches its own exceptions and shows them
' in a message box, so a failure can leave the collection partly updated while the caller carries
' on.
Imports System.Windows.Forms
Imports MINETRA.CORE
Imports LORVAVEX.ESPIRIT.ARCHIVE_LOADER
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.DB
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' 45. (ISPT ProyectaSUBSMen)
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' All of the work is done in CalculaISRNominaIncisoCMixto, which gets the annual
            ' collection and the operation string unchanged. An exception from it only produces a
            ' message box, so the caller never sees the failure.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 45. (ISPT SA)
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Declared outside the Try so the Catch block can put the worker's Clave in the error
        ' message.
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Try
            mTRABAJADORx = mTRABAJADOR

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOx As CLS_PERIODO
            Dim DIRAX As System.Data.DataTable

            mCONCEPTOSx = mCONCEPTOS
            mPERIODOx = mPERIODO

            Dim PERIODOENDIAS As Double = gPARAMS02.DiasProyecta
            ' This assignment replaces the value just read from gPARAMS02.DiasProyecta, so every
            ' projection and proration in this method uses 30.4166.
            PERIODOENDIAS = 30.4166

            Dim MISDIAS As Double
            Dim INGPROYSUBSC As Double
            Dim LIM_INF_BASEBRUTA As Double = 0
            Dim CUOTA_FIJA_BASEBRUTA As Double = 0
            Dim PORC_EXC113 As Double = 0
            Dim BaseNormal As Double = 0
            Dim ISRX As Double = 0
            Dim LIM_INFy As Double = 0
            Dim CUOTA_FIJAy As Double = 0
            Dim PORC_EXCy As Double = 0
            Dim SUBSx As Double = 0
            Dim CREDIT_FIJAz As Double = 0
            Dim ISPTySUBY As Double = 0

            ' Each monthly amount computed below is brought back to the period by multiplying it
            ' by MISDIAS / PERIODOENDIAS.
            MISDIAS = mCONCEPTOSx("DNOM").Total + mCONCEPTOSx("DPEND").Total
            ' MISDIAS is the divisor. If DNOM plus DPEND is 0, Double division gives Infinity
            ' or NaN instead of throwing, so the projection is set to 0 in that case below.
            ' Example: PGR1 5000 over 15 days projects to 5000 / 15 * 30.4166 = 10138.87.
            INGPROYSUBSC = mCONCEPTOSx("PGR1").Total / MISDIAS * PERIODOENDIAS

            ' Unlike IMP1 and 51, PGR1 is overridden without checking Capturado. The first nonzero
            ' capture is written back into PGR1's Total, so later readers of PGR1 also see it, and
            ' the projection is then recomputed from that value.
            If mCONCEPTOSx("PGR1").Cap1 <> 0 Then
                mCONCEPTOSx("PGR1").Total = mCONCEPTOSx("PGR1").Cap1
                INGPROYSUBSC = mCONCEPTOSx("PGR1").Total / MISDIAS * PERIODOENDIAS
            ElseIf mCONCEPTOSx("PGR1").Cap2 <> 0 Then
                mCONCEPTOSx("PGR1").Total = mCONCEPTOSx("PGR1").Cap2
                INGPROYSUBSC = mCONCEPTOSx("PGR1").Total / MISDIAS * PERIODOENDIAS
            ElseIf mCONCEPTOSx("PGR1").Cap3 <> 0 Then
                mCONCEPTOSx("PGR1").Total = mCONCEPTOSx("PGR1").Cap3
                INGPROYSUBSC = mCONCEPTOSx("PGR1").Total / MISDIAS * PERIODOENDIAS
            End If
            ' This check must come after the capture branches, because each branch recomputes the
            ' projection by dividing by MISDIAS and would otherwise bring back an Infinity or NaN
            ' value.
            If MISDIAS = 0 Then INGPROYSUBSC = 0

            ' All three table rows are looked up with the same projected monthly income, so the
            ' tax, subsidy and credit rows belong to the same income level.
            Dim TABLA_IMPUESTOS113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(INGPROYSUBSC)
            Dim TABLA_IMPUESTOS114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(INGPROYSUBSC)
            Dim TABLA_IMPUESTOS115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(INGPROYSUBSC)

            LIM_INF_BASEBRUTA = TABLA_IMPUESTOS113.LimiteInferior
            CUOTA_FIJA_BASEBRUTA = TABLA_IMPUESTOS113.CuotaFija
            ' Excedente is stored as a percentage, so a value of 10 becomes a rate of 0.10.
            PORC_EXC113 = TABLA_IMPUESTOS113.Excedente / 100

            ' Monthly tax is the income above the row's lower limit times the rate, plus the fixed
            ' quota. Example: income 10138.87, limit 7000, Excedente 10 and quota 500 give 3138.87
            ' * 0.10 + 500 = 813.89.
            BaseNormal = ((INGPROYSUBSC - LIM_INF_BASEBRUTA) * PORC_EXC113) + CUOTA_FIJA_BASEBRUTA

            ' Prorates the monthly tax to the period. Continuing the example, 813.89 / 30.4166 *
            ' 15 = 401.37.
            mCONCEPTOSx("IMP1").Total = (BaseNormal / PERIODOENDIAS) * MISDIAS

            ' A captured IMP1 replaces the computed tax with its first nonzero Cap. If all three
            ' are zero, the prorated value stays.
            If mCONCEPTOSx("IMP1").Capturado Then
                If mCONCEPTOSx("IMP1").Cap1 <> 0 Then
                    mCONCEPTOSx("IMP1").Total = mCONCEPTOSx("IMP1").Cap1
                ElseIf mCONCEPTOSx("IMP1").Cap2 <> 0 Then
                    mCONCEPTOSx("IMP1").Total = mCONCEPTOSx("IMP1").Cap2
                ElseIf mCONCEPTOSx("IMP1").Cap3 <> 0 Then
                    mCONCEPTOSx("IMP1").Total = mCONCEPTOSx("IMP1").Cap3
                End If
            End If

            LIM_INFy = TABLA_IMPUESTOS114.LimiteInferior
            CUOTA_FIJAy = TABLA_IMPUESTOS114.CuotaFija
            PORC_EXCy = TABLA_IMPUESTOS114.Excedente / 100

            ' The income above the table 114 lower limit is scaled by both the table 113 rate and
            ' the table 114 rate. The fixed quota is then added, and the sum is multiplied by
            ' gPARAMS02.FactorSubcidio.
            SUBSx = (((INGPROYSUBSC - LIM_INFy) * PORC_EXC113 * PORC_EXCy) + CUOTA_FIJAy) * gPARAMS02.FactorSubcidio
            mCONCEPTOSx("SUBS").Total = (SUBSx / PERIODOENDIAS) * MISDIAS
            ' SUBN uses the same amount before the factor, minus SUBSx, so SUBS plus SUBN equals
            ' the unfactored amount prorated. With a factor of 1, SUBN is 0.
            mCONCEPTOSx("SUBN").Total = (((INGPROYSUBSC - LIM_INFy) * PORC_EXC113 * PORC_EXCy) + CUOTA_FIJAy - SUBSx) / PERIODOENDIAS * MISDIAS

            CREDIT_FIJAz = TABLA_IMPUESTOS115.CuotaFija

            ' The credit is only the table 115 fixed quota, prorated by days. As with PGR1, the
            ' captures below apply without a Capturado check.
            mCONCEPTOSx("CRED").Total = CREDIT_FIJAz / PERIODOENDIAS * MISDIAS

            If mCONCEPTOSx("CRED").Cap1 <> 0 Then
                mCONCEPTOSx("CRED").Total = mCONCEPTOSx("CRED").Cap1
            ElseIf mCONCEPTOSx("CRED").Cap2 <> 0 Then
                mCONCEPTOSx("CRED").Total = mCONCEPTOSx("CRED").Cap2
            ElseIf mCONCEPTOSx("CRED").Cap3 <> 0 Then
                mCONCEPTOSx("CRED").Total = mCONCEPTOSx("CRED").Cap3
            End If

            ' Uses the totals after all overrides, so a captured IMP1, CRED or PGR1 changes the
            ' net result.
            ISPTySUBY = mCONCEPTOSx("IMP1").Total - (mCONCEPTOSx("SUBS").Total + mCONCEPTOSx("CRED").Total)

            ' A positive net goes to 51 and 51A is cleared. Zero or a negative net is stored as a
            ' negative value in 51A; for example, IMP1 400, SUBS 50 and CRED 420 put -70 in 51A
            ' and 0 in 51.
            If ISPTySUBY > 0 Then
                mCONCEPTOSx("51").Total = ISPTySUBY
                mCONCEPTOSx("51A").Total = 0
            Else
                mCONCEPTOSx("51").Total = 0
                mCONCEPTOSx("51A").Total = ISPTySUBY
            End If

            ' 51 is overridden only when it is marked Capturado.
            If mCONCEPTOSx("51").Capturado Then
                If mCONCEPTOSx("51").Cap1 <> 0 Then
                    mCONCEPTOSx("51").Total = mCONCEPTOSx("51").Cap1
                ElseIf mCONCEPTOSx("51").Cap2 <> 0 Then
                    mCONCEPTOSx("51").Total = mCONCEPTOSx("51").Cap2
                ElseIf mCONCEPTOSx("51").Cap3 <> 0 Then
                    mCONCEPTOSx("51").Total = mCONCEPTOSx("51").Cap3
                End If
            End If

            ' 51A is overridden by any nonzero Cap even when it is not marked Capturado, so a
            ' capture can replace the sign-based split above.
            If mCONCEPTOSx("51A").Cap1 <> 0 Then
                mCONCEPTOSx("51A").Total = mCONCEPTOSx("51A").Cap1
            ElseIf mCONCEPTOSx("51A").Cap2 <> 0 Then
                mCONCEPTOSx("51A").Total = mCONCEPTOSx("51A").Cap2
            ElseIf mCONCEPTOSx("51A").Cap3 <> 0 Then
                mCONCEPTOSx("51A").Total = mCONCEPTOSx("51A").Cap3
            End If

        Catch ex As Exception
            ' If the failure came from a missing worker, this line itself would throw inside the
            ' Catch.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADORx.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' 51 --> RLISR  ART 113 1 84 b 23-ENE-2012
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' TRUEISR86 holds the tax on 30 days of salary. The other two hold the tax on that salary
        ' plus a 30-day share of an extra payment. TRUEISP290ZG is reused for concepts 21 and 29.
        Dim TRUEISR86 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim TRUEISP90Z As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim TRUEISP290ZG As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try

            Dim ISP90Z As Double
            Dim ISP290ZG As Double
            Dim ISP390FX6 As Double
            Dim NDIAS30 As Integer
            Dim INGREXCP As Double
            Dim INGREXCMES As Double
            Dim ISRsinsub30 As Double
            Dim ISRsinsubytot As Double
            Dim ISPTDELTA As Double
            Dim REFERENCIA As Double

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            ISP390FX6 = 0
            ISP90Z = 0
            ISP290ZG = 0
            NDIAS30 = 30
            ' ======================================================================
            ' CALCULO DE ISPT CON SUELDO DIARIO * 30 DIAS, SIN: AGUI, FONAC, SUBSIDIO
            ' ======================================================================
            ISRsinsub30 = mTRABAJADOR.SueldoDiario * NDIAS30

            ' The ISPT computed here is the reference that every delta below is measured against.
            TRUEISR86.CalculoReglamento113SinSubsEmp_(ISRsinsub30)

            ' Concept 30 takes part only when its Reglamento is 86. A captured 51B skips the
            ' computation and uses its Cap1 as ISP90Z.
            If mCONCEPTOSx("30").Reglamento = 86 Then
                If mCONCEPTOSx("51B").Capturado Then
                    ISP90Z = mCONCEPTOSx("51B").Cap1
                Else

                    ' The taxable part is the total minus the exempt EX30 amount, spread to a
                    ' 30-day share by dividing by 365 and multiplying by 30. The extra tax on
                    ' salary plus that share, divided by the share, gives a rate that is applied
                    ' to the whole taxable part. Example: 3650 gives a share of 300; base ISPT 800
                    ' and ISPT 860 give a delta of 60 and a rate of 0.2, so ISP90Z = 730.
                    INGREXCP = mCONCEPTOSx("30").Total - mCONCEPTOSx("EX30").Total
                    INGREXCMES = INGREXCP / 365 * NDIAS30
                    ISRsinsubytot = ISRsinsub30 + INGREXCMES
                    TRUEISP90Z.CalculoReglamento113SinSubsEmp_(ISRsinsubytot)
                    ISPTDELTA = TRUEISP90Z.ISPT - TRUEISR86.ISPT
                    ' When the total equals the exempt amount, the share is 0 and no rate can be
                    ' formed, so the contribution is zero.
                    If INGREXCMES <> 0 Then
                        REFERENCIA = ISPTDELTA / INGREXCMES
                        ISP90Z = INGREXCP * REFERENCIA
                    Else
                        ISP90Z = 0
                    End If
                    ' A captured 890Z or 590Z with a nonzero Cap1 cancels the concept 30
                    ' contribution. Because And and Or do not short-circuit, all four lookups are
                    ' always evaluated.
                    If (mCONCEPTOSx("890Z").Capturado Or mCONCEPTOSx("590Z").Capturado) And (mCONCEPTOSx("890Z").Cap1 <> 0 Or mCONCEPTOSx("590Z").Cap1 <> 0) Then
                        ISP90Z = 0
                    End If
                End If
            Else
                ISP90Z = 0
            End If

            If mCONCEPTOSx("21").Reglamento = 86 Then
                ' Same method as for concept 30, with EX21 as the exempt part. There is no 51B or
                ' 890Z/590Z check for this concept.
                INGREXCP = mCONCEPTOSx("21").Total - mCONCEPTOSx("EX21").Total
                INGREXCMES = INGREXCP / 365 * NDIAS30
                ISRsinsubytot = ISRsinsub30 + INGREXCMES
                TRUEISP290ZG.CalculoReglamento113SinSubsEmp_(ISRsinsubytot)
                ISPTDELTA = TRUEISP290ZG.ISPT - TRUEISR86.ISPT
                If INGREXCMES <> 0 Then
                    REFERENCIA = ISPTDELTA / INGREXCMES
                    ISP290ZG = INGREXCP * REFERENCIA
                Else
                    ISP290ZG = 0
                End If
            Else
                ISP290ZG = 0
            End If

            If mCONCEPTOSx("29").Reglamento = 86 Then
                ' Concept 29 uses its full Total, with no exempt amount subtracted.
                INGREXCP = mCONCEPTOSx("29").Total
                INGREXCMES = INGREXCP / 365 * NDIAS30
                ISRsinsubytot = ISRsinsub30 + INGREXCMES
                ' Recomputing on TRUEISP290ZG replaces its earlier result. That is harmless
                ' because ISP290ZG was already stored.
                TRUEISP290ZG.CalculoReglamento113SinSubsEmp_(ISRsinsubytot)
                ISPTDELTA = TRUEISP290ZG.ISPT - TRUEISR86.ISPT
                If INGREXCMES <> 0 Then
                    REFERENCIA = ISPTDELTA / INGREXCMES
                    ISP390FX6 = INGREXCP * REFERENCIA
                Else
                    ISP390FX6 = 0
                End If
            Else
                ISP390FX6 = 0
            End If

            ' Only Cap1 is used for a captured 51B; Cap2 and Cap3 are ignored here. Otherwise the
            ' three contributions are added together, and a negative sum is floored at 0.
            If mCONCEPTOSx("51B").Capturado Then
                mCONCEPTOSx("51B").Total = mCONCEPTOSx("51B").Cap1
            Else
                mCONCEPTOSx("51B").Total = ISP90Z + ISP290ZG + ISP390FX6
                If mCONCEPTOSx("51B").Total < 0 Then mCONCEPTOSx("51B").Total = 0
            End If

            ' In a period that is IsEspecial but not IsEspecial2, these four totals are cleared.
            ' If d_51_ISPT_SA_ runs after this method, it fills them again.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCONCEPTOSx("51A").Total = 0
                mCONCEPTOSx("51").Total = 0
                mCONCEPTOSx("IMP1").Total = 0
                mCONCEPTOSx("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO_028.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51 -->  4550.- REGLAMENTO DE LA LEY DEL ISR VIGENTE A PARTIR DEL 1 DE OCTUBRE DE 1979.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim NDIAS As Integer
        Dim UUU As Double
        Dim PROPOR As Double = 0
        Dim IMPREG59 As Double
        Dim ISPUTILIDAD As Double

        Dim TRUEISR As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            ' A captured 51C takes its first nonzero Cap. If all three are zero it becomes 0,
            ' unlike most other overrides here, which keep the prior Total.
            With mCONCEPTOS("51C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' The monthly salary uses the actual number of days in the month of the
                    ' period's start date, for example 31 for a period starting in a 31-day month.
                    NDIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    UUU = mTRABAJADOR.SueldoDiario * NDIAS 'IMPORTE DE SUELDO MENSUAL

                    TRUEISR.CalculoReglamento113SinSubsEmp_(UUU)
                    ' PROPOR is the effective tax rate on the monthly salary. Example:
                    ' SueldoDiario 500 over 31 days gives 15500; an ISPT of 2325 gives 0.15, so a
                    ' PGR3 of 10000 yields 1500.
                    PROPOR = TRUEISR.ISPT / UUU  'PROPORCION

                    IMPREG59 = mCONCEPTOS("PGR3").Total 'PTU

                    ISPUTILIDAD = IMPREG59 * PROPOR
                    ' A negative result is moved to concept 800 as a positive amount and 51C is
                    ' left at 0.
                    If ISPUTILIDAD < 0 Then
                        mCONCEPTOS("800").Total = ISPUTILIDAD * -1
                        .Total = 0
                    Else
                        .Total = ISPUTILIDAD
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("51D")
                ' A captured Cap1 is routed by sign: a negative value goes to 890Z as a positive
                ' amount, and a positive value goes to 590Z. Cap2 and Cap3 are not routed but are
                ' cleared.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If

                    ' Clearing every field and Capturado means a second call does nothing, and 51D
                    ' itself contributes 0. The captured amount then lives only in 890Z or 590Z.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0

                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0

                    mCONCEPTOS("51D").Capturado = False

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51B")
                ' Applies the first nonzero Cap regardless of Capturado. If all are zero, the
                ' Total set earlier, for example by d_51x_REGLAMENTO_86_, is kept.
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("51C")
                ' A captured 51C takes Cap1 or 0, and Exit Function skips the balance processing
                ' entirely.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                    Exit Function
                End If
            End With

            ' With no balance collection, the 51C Total keeps whatever value it already had.
            If mSALDOS Is Nothing Then Exit Function

            Dim ImporteCredito As Double

            ' For each 51C balance, the discount is charged if the balance exceeds it; otherwise
            ' the remaining balance is charged. Example: Saldo 1000 and Descuento 300 add 300 and
            ' leave 700; Saldo 200 and Descuento 300 add 200 and leave 0. Totals accumulate with
            ' +=, but Saldo keeps only the last matching balance.
            For Each mSALDO As CLS_SALDOS In mSALDOS
                If mSALDO.ClaveConcepto = "51C" Then
                    ImporteCredito = mSALDO.Saldo - mSALDO.Descuento
                    mCONCEPTOS("51C").Total += IIf(ImporteCredito > 0, mSALDO.Descuento, mSALDO.Saldo)
                    mCONCEPTOS("51C").Saldo = IIf(ImporteCredito > 0, ImporteCredito, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51E")
                ' Same first-nonzero override as for 51B, with no Capturado check. If all Caps are
                ' zero, Total is unchanged.
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51B")
                ' Only a captured entry changes Total, and then only from Cap1. Exento and Gravado
                ' are always reset to 0.
                If .Capturado Then .Total = .Cap1
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51C")
                ' 51C is also written by d_51xx_REGLAMENTO_79_ and d_51C_AJUSTE_CREDITO_, so
                ' whichever of them runs last decides the Total.
                If .Capturado Then .Total = .Cap1
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51D")
                ' If d_51D_AjusteAnualIspt ran first, it has already cleared Capturado and Cap1,
                ' so this line changes nothing.
                If .Capturado Then .Total = .Cap1
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51E")
                ' Same capture rule as the other 51 entries.
                If .Capturado Then .Total = .Cap1
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTRABAJADORx As CLS_TRABAJADORc

        Try
            mTRABAJADORx = mTRABAJADOR

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOx As CLS_PERIODO
            Dim mANUALESx As CLS_COLLECTION_CONCEPTOS
            Dim DIRAX As System.Data.DataTable

            mCONCEPTOSx = mCONCEPTOS
            mPERIODOx = mPERIODO
            mANUALESx = mANUALES

            Dim NUMDIAS As Double
            Dim NUMXT2 As Double
            Dim ISRSALDOSENTARSC1 As Double = 0
            Dim LIM_INF_BASEBRUTA1 As Double = 0
            Dim CUOTA_FIJA_BASEBRUTA1 As Double = 0
            Dim PORCENTAJE_EXCED1 As Double = 0
            Dim ANUALISR1 As Double = 0
            Dim LIM_INF_BASEBRUTA3 As Double = 0
            Dim CUOTA_FIJA_BASEBRUTA3 As Double = 0
            Dim PORCENTAJE_EXCED3 As Double = 0
            Dim ANUALCRED As Double = 0
            Dim NUMX6 As Double
            Dim NUMTOTAL As Double

            ' Always overwritten from 01A, with no capture check. Example: 01A of 20000 gives
            ' 2000.
            NUMTOTAL = mCONCEPTOSx("01A").Total
            NUMX6 = NUMTOTAL * 0.1

            mCONCEPTOSx("51G").Total = NUMX6


        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51H")
                ' Same capture rule: Cap1 only when captured, and Exento and Gravado are always
                ' cleared.
                If .Capturado Then .Total = .Cap1
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51I")
                ' Same capture rule as the other entries of this group.
                If .Capturado Then .Total = .Cap1
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51J")
                ' Without a capture, 51J is stored as a negative amount: 01A of 20000 gives -3200.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Total = (mCONCEPTOSx("01A").Total * 0.16) * -1
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function



    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSx = mCONCEPTOS

            With mCONCEPTOSx("51F")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' Reads the current 51J Total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run
                    ' first. Two thirds of it, with the sign reversed, gives a positive amount:
                    ' -3200 becomes 2133.33. A captured 51J feeds its Cap1 value into this result.
                    .Total = mCONCEPTOSx("51J").Total / 3 * 2 * -1
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
