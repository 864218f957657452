' Computes payroll deduction concepts for one worker and period by reading and writing entries of
' a shared concept collection keyed by string codes such as "30", "51B" or "52". Each formula
' receives the worker, the period and the collection. It reads totals and captured inputs
' (Capturado, Cap1 to Cap3) left by earlier steps and writes Total, Saldo or zeroes into the same
' or other entries. Because of this, the caller's order matters: the pension formula reads the
' "51", "51A" and "52" totals, and "53" copies "45". Each formula catches its own exceptions and
' shows them in a message box instead of rethrowing, so entries written before a failure stay
' changed. Tax amounts come from CLS_IMPUESTOS, and contribution rates come from the dbPORCIMSS
' row in effect at the period start.
Option Strict Off
Imports System.Math
Imports MinetraLogic.v5.ConfiguradorDocumentos
Imports Procnasa.v5
Imports System.Security.Cryptography
Imports System.Globalization
Imports System.Windows.Forms
Imports MinetraCore.v5.Formularios
Imports MinetraLogic.v5.Formularios
Imports ESPIRIT.LORVAVEX.CFDI

Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO

#Region "CALCULOS"

    '******************************************
    '   FORMULAS
    '******************************************
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        ' The whole calculation is handed to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto with the
        ' period and annual collections and Operacion unchanged; this wrapper only turns an
        ' exception into a message box.
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Spreads the tax on the gravable part of "30" and of "21" (Total minus the matching "EX"
        ' entry) over a month. Each part is scaled to 30 days of a year and added to a 30-day
        ' salary, and the extra tax over the salary alone gives a rate. That rate is applied to
        ' the whole gravable amount, and the sum of both parts is stored in "51B".
        Try
            Dim mcs As CLS_COLLECTION_CONCEPTOS
            Dim pg3 As Double
            Dim pg3Desc As Double
            Dim pg3DescProyect As Double
            Dim cess As CLS_IMPUESTOS
            Dim isptGravadoMen As CLS_IMPUESTOS
            Dim difIspt As Double
            Dim factor As Double
            Dim ppg3 As Double
            Dim DiasMes As Integer
            Dim SalarioMes As Double
            Dim isptProyect As CLS_IMPUESTOS
            Dim pg4 As Double
            Dim pg4Desc As Double
            Dim pg4DescProyect As Double
            Dim ppg4 As Double
            cess = New CLS_IMPUESTOS
            isptGravadoMen = New CLS_IMPUESTOS
            isptProyect = New CLS_IMPUESTOS
            mcs = mCONCEPTOS
            ' The month is fixed at 30 days here, while the rule 79 formula uses the real length
            ' of the period's starting month.
            DiasMes = 30
            SalarioMes = mTRABAJADOR.SueldoDiario * DiasMes
            ' The tax on the salary alone is computed once and serves as the subtraction term for
            ' both the "30" and the "21" projections.
            isptGravadoMen.CalculoReglamento113SinSubsEmp_(SalarioMes)
            If mcs("30").Reglamento = 86 Then
                ' A captured "51B" supplies the "30" part directly from Cap1, skipping both the
                ' projection and the "890Z"/"590Z" check below.
                If mcs("51B").Capturado Then
                    ppg3 = mcs("51B").Cap1
                Else
                    pg3 = mcs("30").Total - mcs("EX30").Total
                    ' Worked case: pg3 = 3650 gives pg3Desc = 3650 / 365 * 30 = 300; if the tax on
                    ' salary + 300 is 60 above the tax on the salary, factor = 60 / 300 = 0.2 and
                    ' ppg3 = 3650 * 0.2 = 730.
                    pg3Desc = pg3 / 365 * DiasMes
                    pg3DescProyect = SalarioMes + pg3Desc
                    isptProyect.CalculoReglamento113SinSubsEmp_(pg3DescProyect)
                    difIspt = isptProyect.ISPT - isptGravadoMen.ISPT
                    ' When the gravable part is zero, i.e. Total equals its exempt entry, the rate
                    ' would divide by zero, so the part is set to 0 instead.
                    If pg3Desc <> 0 Then
                        factor = difIspt / pg3Desc
                        ppg3 = pg3 * factor
                    Else
                        ppg3 = 0
                    End If
                    ' The "30" part is dropped when either "890Z" or "590Z" is captured and either
                    ' of them has a non-zero Cap1.
                    If (mcs("890Z").Capturado Or mcs("590Z").Capturado) And (mcs("890Z").Cap1 <> 0 Or mcs("590Z").Cap1 <> 0) Then
                        ppg3 = 0
                    End If
                End If
            Else
                ppg3 = 0
            End If
            ' "21" uses the same projection with its own tax object, but has no capture override
            ' and no "890Z"/"590Z" condition.
            If mcs("21").Reglamento = 86 Then
                pg4 = mcs("21").Total - mcs("EX21").Total
                pg4Desc = pg4 / 365 * DiasMes
                pg4DescProyect = SalarioMes + pg4Desc
                cess.CalculoReglamento113SinSubsEmp_(pg4DescProyect)
                difIspt = cess.ISPT - isptGravadoMen.ISPT
                If pg4Desc <> 0 Then
                    factor = difIspt / pg4Desc
                    ppg4 = pg4 * factor
                Else
                    ppg4 = 0
                End If
            Else
                ppg4 = 0
            End If
            ' "51B" is overwritten on every call; e.g. a captured "51B" of 400 with "21" not under
            ' rule 86 gives 400 + 0.
            mcs("51B").Total = ppg3 + ppg4
            ' Only periods that are IsEspecial but not IsEspecial2 zero these four entries; this
            ' runs after "51B" is stored and leaves it intact.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                mcs("51A").Total = 0
                mcs("51").Total = 0
                mcs("IMP1").Total = 0
                mcs("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Applies an average tax rate, the tax on one calendar month of salary divided by that
        ' salary, to the "PGR3" total and stores the result in "51C".
        Try
            Dim mcs As CLS_COLLECTION_CONCEPTOS
            Dim DiasMes As Integer
            Dim SalarioMes As Double
            Dim pg3 As Double
            Dim pg3Proyect As Double
            Dim factor As Double = 0
            Dim cess As CLS_IMPUESTOS

            cess = New CLS_IMPUESTOS
            mcs = mCONCEPTOS

            'PGX3   CONCEPTO 51C

            'CALCULAMOS FACTOR DE PRO
            DiasMes = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            ' DaysInMonth makes the month length follow the period's start date, e.g. 28 for a
            ' February start in a non-leap year and 31 for a March start.
            SalarioMes = mTRABAJADOR.SueldoDiario * DiasMes
            cess.CalculoReglamento113_(SalarioMes)
            ' Example: SalarioMes 9000 with ISPT 900 gives factor 0.1, so a "PGR3" of 2000 yields
            ' 200; unlike the rule 86 formula this uses CalculoReglamento113_ rather than the
            ' SinSubsEmp_ variant.
            factor = cess.ISPT / SalarioMes

            'AJUSTAMOS EL ISPT DE LA PERC GRAVABLE ESPECIAL (PGX3)
            pg3 = mcs("PGR3").Total
            pg3Proyect = pg3 * factor
            mcs("51C").Total = pg3Proyect
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured "51D" acts as a one-shot signed input: a negative Cap1 goes to "890Z" as a
        ' positive amount, e.g. -150 gives 150, and a positive one goes to "590Z" unchanged.
        Try
            Dim mC As CLS_CONCEPTO
            mC = mCONCEPTOS("51D")
            If mC.Capturado Then
                If mC.Cap1 <> 0 Then
                    If mC.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mC.Cap1 * -1
                    ElseIf mC.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mC.Cap1
                    End If
                End If
                ' The entry is cleared and Capturado reset whenever "51D" was captured, even with
                ' Cap1 = 0, so the input is consumed once; an uncaptured "51D" leaves everything
                ' untouched.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first non-zero of Cap1, Cap2, Cap3, in that order, becomes the "51B" Total.
        ' Capturado is not consulted, and when all three are zero the Total keeps whatever an
        ' earlier formula stored.
        Try
            Dim mcs As CLS_COLLECTION_CONCEPTOS
            mcs = mCONCEPTOS
            If mcs("51B").Cap1 <> 0 Then
                mcs("51B").Total = mcs("51B").Cap1
            ElseIf mcs("51B").Cap2 <> 0 Then
                mcs("51B").Total = mcs("51B").Cap2
            ElseIf mcs("51B").Cap3 <> 0 Then
                mcs("51B").Total = mcs("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' A captured "51C" takes Cap1, or 0 when Cap1 is zero. Otherwise each "51C" balance row
        ' adds one instalment to the Total and leaves the remainder in Saldo.
        Try
            Dim mCred As Double
            Dim mS As CLS_SALDOS
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    For Each mS In mSALDOS
                        If mS.ClaveConcepto = "51C" Then
                            ' Example: Saldo 1000 and Descuento 300 add 300 and leave 700; Saldo
                            ' 200 and Descuento 300 give mCred -100, add the remaining 200 and
                            ' leave 0. Equal values give mCred 0, so the Saldo is added and 0
                            ' remains.
                            mCred = mS.Saldo - mS.Descuento
                            ' The += adds onto any Total already present, and with several
                            ' matching rows Saldo ends with the last row's remainder.
                            mCONCEPTOS("51C").Total += IIf(mCred > 0, mS.Descuento, mS.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mCred > 0, mCred, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Three paths produce "52". A captured value is taken as is. A movement inside the period
        ' splits the days: earlier days use the previous integrated salary and later days the
        ' current one. Otherwise the whole period uses the current salary. Each component is
        ' salary times a percent rate times days; RT taxes only the excess over three UMA, and IV
        ' and CV cap the salary at ivst or cvst times UMA.
        Try
            Dim mcs As CLS_COLLECTION_CONCEPTOS
            Dim mp As CLS_PERIODO
            Dim mt As CLS_TRABAJADORc

            Dim _SalarioMNaFijo As Double
            Dim swIMSS As Double


            mcs = mCONCEPTOS
            mp = mPERIODO
            mt = mTRABAJADOR

            '   VARIABLES DE LA FORMULA ANTERIOR:
            Dim MVDCP As Double
            Dim MVPCP As Double

            'VARIABLES DEL CALCULO ACTUAL:

            Dim FConsiderados As Double


            Dim cpt, pdt, crpt, ivt, cvt As Double
            Dim cvst, ivst As Integer
            Dim SI, EG, RT, IV, CV As Double


            Dim dr2() As DataRow
            Dim dr As DataRow

            Dim DiasFPEV As Integer
            Dim DAUS As Integer
            Dim DINCAP As Integer

            Dim RT1, IV1, CV1, RT2, IV2, CV2, IV3, CV3 As Double
            Dim UMA As Double


            ' When "52" has AplicaUma = "SI" the reference is the daily UMA, otherwise
            ' gPARAMS02.SalarioMinimoDf; UMA is the one used in the formulas below.
            UMA = IIf(mcs("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            _SalarioMNaFijo = IIf(mcs("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DFINAL, DFALTAN, DF As Double
            ' A captured "50" makes the days DiasTrabajados minus the "DVAC" and "DPXP" totals;
            ' otherwise they are the "DVIG" total.
            If mcs("50").Capturado Then
                DF = mt.DiasTrabajados - (mcs("DVAC").Total + mcs("DPXP").Total)
            Else
                DF = mcs("DVIG").Total
            End If

            ' Captured priority is Cap1, then Cap2, then Cap3; unlike "51B", all three zero sets
            ' the Total to 0.
            If mcs("52").Capturado Then
                If mcs("52").Cap1 <> 0 Then
                    mcs("52").Total = mcs("52").Cap1
                ElseIf mcs("52").Cap2 <> 0 Then
                    mcs("52").Total = mcs("52").Cap2
                ElseIf mcs("52").Cap3 <> 0 Then
                    mcs("52").Total = mcs("52").Cap3
                Else
                    mcs("52").Total = 0
                End If
            Else
                If mt.MovimientoEnPeriodoActual(mt, mp.FechaInicial, mp.FechaFinal) Then
                    ' Example: DF 15 and DiasMovimiento 5 give 10 days priced at
                    ' SalarioIntegradoAnterior and 5 days at SueldoIntegrado.
                    DFINAL = DF - mt.DiasMovimiento
                    DFALTAN = mt.DiasMovimiento

                    MVDCP = (mcs("DVAC").Total * mcs("21").Total + mcs("30").Total) / 365
                    MVPCP = (mcs("10").Total + mcs("19").Total + mcs("18").Total + mcs("17").Total + mcs("45").Total) / mt.DiasTrabajados

                    SI = mt.SalarioIntegradoAnterior

                    'VARIABLES DEL PRIMER PERIODO
                    dr2 = dbPORCIMSS.Select("FECHA<=#" & mp.FechaInicial.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' The rates come from the newest dbPORCIMSS row dated on or before the period
                    ' start, via the FECHA DESC sort. The date is written MM/dd/yyyy with the
                    ' invariant culture for the #...# literal in the filter. A null column reads
                    ' as 0; with no matching row the rates stay unset and every component is zero.
                    If dr2.Length > 0 Then
                        dr = dr2(0)
                        cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                        pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                        crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                        ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                        cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                        ' cvst and ivst are Integer, so under Option Strict Off any fractional
                        ' table value is rounded on assignment.
                        cvst = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                        ivst = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                    End If

                    DiasFPEV = DFINAL

                    DAUS = mcs("DAUS").Total

                    DINCAP = mcs("DINCAP").Total

                    'Periodo 1
                    RT1 = (SI - UMA * 3) * (cpt / 100) * (DAUS + DiasFPEV)
                    ' Example: SI 500, UMA 100 and cpt 1 give (500 - 300) * 0.01 = 2 per day over
                    ' absence plus first-segment days; an SI below 300 floors to 0.
                    If RT1 < 0 Then RT1 = 0
                    IV1 = SI * (pdt / 100) * (DAUS + DiasFPEV)
                    CV1 = SI * (crpt / 100) * (DAUS + DiasFPEV)

                    ' IV and CV count days without absences and cap the salary: with UMA 100, ivst
                    ' 25 and SI 3000, the base is 2500 instead of 3000.
                    If mt.SalarioIntegradoAnterior >= ivst * UMA Then
                        IV = UMA * ivst * (ivt / 100) * DiasFPEV
                    Else
                        IV = mt.SalarioIntegradoAnterior * (ivt / 100) * DiasFPEV
                    End If

                    If mt.SalarioIntegradoAnterior >= cvst * UMA Then
                        CV = UMA * cvst * (cvt / 100) * DiasFPEV
                    Else
                        CV = mt.SalarioIntegradoAnterior * (cvt / 100) * DiasFPEV
                    End If

                    If RT1 < 0 Then RT1 = 0

                    ' RT holds the whole first segment so the second segment's components can be
                    ' added to it at the end.
                    RT = RT1 + IV1 + CV1 + IV + CV

                    'VARIABLES DEL SEGUNDO PERIODO
                    MVDCP = (mcs("DVAC").Total * mcs("21").Total + mcs("30").Total) / 365
                    MVPCP = (mcs("10").Total + mcs("19").Total + mcs("18").Total + mcs("17").Total + mcs("45").Total) / mt.DiasTrabajados
                    EG = mt.SueldoIntegrado


                    ' The second lookup uses the same start-date filter, so both segments apply
                    ' the same rates and only salary and days differ.
                    dr2 = dbPORCIMSS.Select("FECHA<=#" & mp.FechaInicial.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dr2.Length > 0 Then
                        dr = dr2(0)
                        cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                        pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                        crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                        ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                        cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                        cvst = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                        ivst = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                    End If


                    DiasFPEV = DFALTAN

                    ' Absence days are already counted in the first segment.
                    DAUS = 0
                    DINCAP = mcs("DINCAP").Total

                    'Periodo 2
                    RT2 = (EG - UMA * 3) * (cpt / 100) * (DAUS + DiasFPEV)
                    If RT2 < 0 Then RT2 = 0
                    ' The second segment repeats the formulas with EG, the current
                    ' SueldoIntegrado, over the DiasMovimiento days.
                    IV2 = EG * (pdt / 100) * (DAUS + DiasFPEV)

                    CV2 = EG * (crpt / 100) * (DAUS + DiasFPEV)

                    If mt.SueldoIntegrado >= ivst * UMA Then
                        IV3 = UMA * ivst * (ivt / 100) * DiasFPEV
                    Else
                        IV3 = mt.SueldoIntegrado * (ivt / 100) * DiasFPEV
                    End If

                    If mt.SueldoIntegrado >= cvst * UMA Then
                        CV3 = UMA * cvst * (cvt / 100) * DiasFPEV
                    Else
                        CV3 = mt.SueldoIntegrado * (cvt / 100) * DiasFPEV
                    End If

                    If RT2 < 0 Then RT2 = 0

                    ' "52A" is zeroed and "52" receives the sum of both segments.
                    mcs("52A").Total = 0
                    mcs("52").Total = RT + RT2 + IV2 + CV2 + IV3 + CV3
                Else

                    MVDCP = (mcs("DVAC").Total * mcs("21").Total + mcs("30").Total) / 365
                    MVPCP = (mcs("10").Total + mcs("19").Total + mcs("18").Total + mcs("17").Total + mcs("45").Total) / mt.DiasTrabajados
                    EG = mt.SueldoIntegrado

                    dr2 = dbPORCIMSS.Select("FECHA<=#" & mp.FechaInicial.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dr2.Length > 0 Then
                        dr = dr2(0)
                        cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                        pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                        crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                        ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                        cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                        cvst = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                        ivst = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                    End If

                    'Total
                    DiasFPEV = DF + mcs("DPEND").Total + mcs("DVAC").Total
                    DAUS = mcs("DAUS").Total
                    DINCAP = mcs("DINCAP").Total

                    ' Without a movement the days are DF plus "DPEND" and "DVAC". RT, IV and CV
                    ' also add DAUS, while IV1 and CV1 do not: DF 15, DVAC 2 and DAUS 1 give 18
                    ' days and 17 days.
                    RT = (EG - UMA * 3) * (cpt / 100) * (DiasFPEV + DAUS)
                    If RT < 0 Then RT = 0

                    IV = EG * (pdt / 100) * (DiasFPEV + DAUS)
                    CV = EG * (crpt / 100) * (DiasFPEV + DAUS)

                    If mt.SueldoIntegrado >= ivst * UMA Then
                        IV1 = UMA * ivst * (ivt / 100) * DiasFPEV
                    Else
                        IV1 = mt.SueldoIntegrado * (ivt / 100) * DiasFPEV
                    End If

                    If mt.SueldoIntegrado >= cvst * UMA Then
                        CV1 = UMA * cvst * (cvt / 100) * DiasFPEV
                    Else
                        CV1 = mt.SueldoIntegrado * (cvt / 100) * DiasFPEV
                    End If

                    If RT < 0 Then RT = 0

                    mcs("52").Total = RT + IV + CV + IV1 + CV1
                    mcs("52A").Total = 0
                End If
            End If

            ' After every path, a captured value included, both "52" and "52A" are zeroed when
            ' SueldoIntegrado is below SalarioMinimoDf * 1.0452; e.g. a minimum of 100 sets the
            ' threshold at 104.52.
            If mt.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                mcs("52").Total = 0
                mcs("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured non-zero Cap1 sets both "53" and "45". A captured zero leaves both as they
        ' were, and an uncaptured "53" copies the "45" total.
        Try
            Dim mcs As CLS_COLLECTION_CONCEPTOS
            mcs = mCONCEPTOS
            If mcs("53").Capturado Then
                If mcs("53").Cap1 <> 0 Then
                    mcs("53").Total = mcs("53").Cap1
                    mcs("45").Total = mcs("53").Cap1
                End If
            Else
                mcs("53").Total = mcs("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern: a captured non-zero Cap1 fills "54" and "54A", while "42" is left
        ' unchanged. Uncaptured, both copy the "42" total, and a captured zero leaves them as they
        ' were.
        Try
            Dim mcs As CLS_COLLECTION_CONCEPTOS
            mcs = mCONCEPTOS
            If mcs("54").Capturado Then
                If mcs("54").Cap1 <> 0 Then
                    mcs("54").Total = mcs("54").Cap1
                    mcs("54A").Total = mcs("54").Cap1
                End If
            Else
                mcs("54").Total = mcs("42").Total
                mcs("54A").Total = mcs("42").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured "54B" is touched, taking Cap1 or 0; uncaptured, its Total stays as set
        ' elsewhere.
        Try
            If mCONCEPTOS("54B").Capturado Then
                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured "54C" is touched, taking Cap1 or 0; uncaptured, its Total stays as set
        ' elsewhere.
        Try
            If mCONCEPTOS("54C").Capturado Then
                If mCONCEPTOS("54C").Cap1 <> 0 Then
                    mCONCEPTOS("54C").Total = mCONCEPTOS("54C").Cap1
                Else
                    mCONCEPTOS("54C").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mp As CLS_PERIODO
            Dim mcs As CLS_COLLECTION_CONCEPTOS
            Dim mt As CLS_TRABAJADORc
            Dim s As Double

            mt = mTRABAJADOR
            mcs = mCONCEPTOS
            mp = mPERIODO
            ' A captured "55" takes Cap1 even when it is zero and exits before the kardex load and
            ' the calculation.
            If mcs("55").Capturado Then
                mcs("55").Total = mcs("55").Cap1
                Exit Function
            End If

            ' The kardex is loaded before CalculaPensionAlimenticia is called. The current "PERC",
            ' "51", "51A", "52" and "NOGR" totals are passed, so the formulas that fill them must
            ' run earlier in the same pass.
            mt.LoadKardexBasico()
            mcs("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mt.ClaveCompania, mt.Clave, mp.TipoNomina, mp.Clave, mcs("PERC").Total, mcs("51").Total, mcs("51A").Total, mcs("52").Total, 0, 0, 0, 0, 0, 0, mcs("NOGR").Total)
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
