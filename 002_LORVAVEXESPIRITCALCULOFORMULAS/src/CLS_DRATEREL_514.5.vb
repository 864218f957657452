' Computes one worker's payroll concepts for a period by reading and writing entries of a concept
' collection keyed by code, taking month-to-date figures from AcumuladoMensual of a second
' collection. The perception methods (45 vouchers, the 45A complement, 46, 50, 56B and the
' 890Z/590Z adjustments) set Total, Exento and Gravado. They take these from captured values Cap1
' to Cap3, or from salary, day counts and gPARAMS02 parameters, and some add their taxable part to
' the PGR1 or PSGR accumulators. d_51_ISPT_ then reads PGR1 and PSGR to project a monthly base,
' looks up tax tables and writes IMP1, CRED, 51 and 51A, so the accumulating methods have to run
' on the same collection before it. d_51x_REGLAMENTO_86_PTU_ separately prices the extra tax on
' amounts flagged with Reglamento 86 into 51B. Each method catches its own exceptions and shows
' them in a MessageBox without rethrowing, so any values already written stay in place.
Imports MinetraLogic
Imports MinetraLogic.MinetraCultureInfo
Imports LORVAVEX.Datos
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out the voucher amount for concept 45 from a capture or from company-specific rules,
    ''' limits the exempt share to what is left of the monthly exemption, and pushes the taxable
    ''' excess into PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mTRA As CLS_TRABAJADORc
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mPE As CLS_PERIODO
            Dim mMAN As CLS_COLLECTION_CONCEPTOS

            mPE = mPERIODO
            mTRA = mTRABAJADOR
            mCon = mCONCEPTOS
            mMAN = mANUALES

            Dim dias As Double
            dias = mCon("DVIG").Total + mCon("DVAC").Total + mCon("SEPD").Total + mCon("DPEND").Total
            ' Subtracting (DAUS - DIASO) removes absence days and adds back DIASO days, e.g. DVIG
            ' 15, DAUS 2, DIASO 1 gives 15 - (2 - 1) = 14.
            dias -= mCon("DAUS").Total - mCon("DIASO").Total

            ' A worker hired inside the period is counted in calendar days from hire to period end
            ' inclusive, e.g. hired on day 10 of a period ending on day 15 gives 6, and this
            ' replaces the absence-adjusted count above.
            If mTRA.FechaIngreso >= mPE.FechaInicial And mTRA.FechaIngreso <= mPE.FechaFinal Then
                dias = DateDiff(DateInterval.Day, mTRA.FechaIngreso, mPE.FechaFinal) + 1
            End If

            Dim days As Double
            ' Same day formula over the month-to-date accumulations, so that totalDays covers
            ' earlier periods of the month plus this one; only the month-end rules for companies
            ' 006, 002 and 003 use it.
            days = mMAN("DVIG").AcumuladoMensual + mMAN("DVAC").AcumuladoMensual + mMAN("SEPD").AcumuladoMensual + mMAN("DPEND").AcumuladoMensual
            days -= mMAN("DAUS").AcumuladoMensual - mMAN("DIASO").AcumuladoMensual

            Dim totalDays As Double
            totalDays = dias + days


            'Exento Vales de Despensa.

            Dim UMA As Double

            Dim vales As Double
            Dim DiasMes As Integer
            Dim ValesMaximo As Double, ValesPlaticados As Double


            ' Calendar days of the month the period starts in, e.g. 29 for a February in a leap
            ' year; used to prorate the fixed monthly amounts below.
            DiasMes = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPE.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPE.FechaInicial))

            ' UMA here follows the AplicaUma text flag and only feeds ExentoTope, while
            ' ExentoPorLey on the next line follows the separate Exento_UMA flag and drives the
            ' monthly exemption.
            UMA = IIf(mCon("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ExentoPorLey As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Per-period cap for computed vouchers: 15 days plus DPEND days at the chosen daily
            ' value, e.g. 100 with DPEND 0 gives 1500.
            Dim ExentoTope As Double = UMA * (15 + mCon("DPEND").Total)
            ' Monthly exemption is 30 days of ExentoPorLey less the EX49 already exempted this
            ' month, floored at zero, e.g. 30 x 100 = 3000, minus 1800 accumulated, leaves 1200.
            Dim Exento As Double = ExentoPorLey * 30
            Exento -= mMAN("EX49").AcumuladoMensual
            Exento = IIf(Exento <= 0, 0, Exento)

            vales = 0 : ValesMaximo = 0
            ' A captured Cap1 is taken as the whole voucher amount without applying ExentoTope;
            ' only its exempt share is limited to the remaining exemption.
            If mCon("45").Capturado Then
                If mCon("45").Cap1 <> 0 Then vales = mCon("45").Cap1 Else vales = 0 '<< Tomar en cuenta la misma opcion que se maneja en 31A.
                If (vales > Exento) Then ValesMaximo = Exento Else ValesMaximo = vales
            Else
                Dim FACPAG As Double
                ' For category S each following If can overwrite vales, and when no rule matches
                ' (e.g. company 002 outside month end, or 009 with a TipoFactor other than
                ' SPB/SNB) vales stays 0.
                If mTRA.CategoriaFactor.Trim = "S" Then
                    If mTRA.ClaveCompania.Trim <> "009" And mTRA.ClaveCompania.Trim <> "012" And mTRA.ClaveCompania.Trim <> "002" And mTRA.ClaveCompania.Trim <> "003" And mTRA.ClaveCompania.Trim <> "006" Then
                        FACPAG = gPARAMS02.ValesDespensaSp
                        vales = mTRA.SueldoDiario * dias * FACPAG
                    End If
                    ' Fixed monthly amounts are prorated by calendar days, e.g. 135 / 30 x 15 =
                    ' 67.5.
                    If mTRA.ClaveCompania.Trim = "009" And mTRA.TipoFactor.Trim = "SPB" Then vales = 135 / DiasMes * dias
                    If mTRA.ClaveCompania.Trim = "009" And mTRA.TipoFactor.Trim = "SNB" Then vales = 350 / DiasMes * dias
                    ' Company 012 prorates the ValesDespensaSc parameter over the period's own
                    ' length mPE.Dias rather than the calendar month.
                    If mTRA.ClaveCompania.Trim = "012" Then vales = gPARAMS02.ValesDespensaSc / mPE.Dias * (dias + mCon("DIASO").Total)
                    If mTRA.ClaveCompania.Trim = "006" And mPE.IsMesFin Then
                        Dim ValesPagar As Double
                        ' At month end company 006 pays what remains of 250 after concept 45's
                        ' month-to-date total, e.g. 250 - 100 = 150, spread over the month's days
                        ' worked.
                        ValesPagar = 250 - mMAN("45").AcumuladoMensual
                        vales = ValesPagar / DiasMes * totalDays + (mCon("DIASO").Total + mMAN("DIASO").AcumuladoMensual)
                    End If
                    ' A worker with exactly 21 days qualifies for the SPA amount (>= 21) but not
                    ' the SNA amount (> 21).
                    If mTRA.ClaveCompania.Trim = "002" And mPE.IsMesFin And mTRA.TipoFactor.Trim = "SPA" And totalDays >= 21 Then vales = 440
                    If mTRA.ClaveCompania.Trim = "002" And mPE.IsMesFin And mTRA.TipoFactor.Trim = "SNA" And totalDays > 21 Then vales = 470
                    If mTRA.ClaveCompania.Trim = "003" And mPE.IsMesFin Then vales = 530 / DiasMes * totalDays
                Else
                    ' Other categories use the ValesDespensaCp factor on salary times days plus
                    ' DIASO, except company 009, which gets a flat 8% of salary per day, e.g. 500
                    ' x 0.08 x 15 = 600.
                    If mTRA.ClaveCompania.Trim <> "009" Then
                        FACPAG = gPARAMS02.ValesDespensaCp
                        vales = mTRA.SueldoDiario * (dias + mCon("DIASO").Total) * FACPAG
                    Else
                        If mTRA.ClaveCompania.Trim = "009" Then vales = mTRA.SueldoDiario * 0.08 * dias
                    End If
                End If

                ' Only the computed path is clipped to ExentoTope; captured amounts skipped this
                ' block.
                If vales > ExentoTope Then
                    vales = ExentoTope
                End If

                ' ValesMaximo is the exempt share: the voucher amount or the remaining monthly
                ' exemption, whichever is smaller.
                If vales > Exento Then
                    ValesMaximo = Exento
                Else
                    ValesMaximo = vales
                End If
            End If

            ' Nothing is written when vales is zero or negative, so concepts 45, 49, EX49 and PSGR
            ' keep whatever values they already had.
            If vales > 0 Then

                'En donde el excedente se pondria en la concepto 49 existente en la nomina de salario
                'Con el final de mes se hace un ajuste.
                mCon("45").Total = vales
                mCon("45").Exento = ValesMaximo
                ' The exempt amount is also written to 49 and EX49; EX49's AcumuladoMensual is
                ' what the exemption calculation above subtracts.
                mCon("49").Total = ValesMaximo
                mCon("EX49").Total = ValesMaximo

                ' Only the taxable excess (Total - Exento) reaches PSGR, which d_51_ISPT_ includes
                ' in its projected base.
                mCon("PSGR").Total += mCon("45").Total - mCon("45").Exento
            End If

        Catch ex As Exception
            ' Errors are reported with the worker key; earlier writes to the concepts are not
            ' undone.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRA.Clave.Trim & "): " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45A, fully taxable, either as a captured monthly amount prorated by days
    ''' or, for company 006 category C only, as 10% of salary capped at the daily UMA or minimum
    ''' wage times days.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mPE As CLS_PERIODO
            Dim mTRA As CLS_TRABAJADORc
            Dim mMAN As CLS_COLLECTION_CONCEPTOS

            mCon = mCONCEPTOS
            mTRA = mTRABAJADOR
            mMAN = mANUALES
            mPE = mPERIODO

            ' Resetting first means any company, branch or category not covered below ends with
            ' 45A at zero.
            mCon("45A").Total = 0
            ' Called before any worker field is read in this method.
            mTRA.LoadKardexBasico()

            Dim dias As Double
            dias = mCon("DVIG").Total + mCon("DVAC").Total + mCon("SEPD").Total + mCon("DPEND").Total
            ' Unlike p_45_ValesDespensa there is no hire-date override here; the count is present
            ' days minus DAUS plus DIASO.
            dias = dias - mCon("DAUS").Total
            dias += mCon("DIASO").Total

            Dim days As Double
            days = mMAN("DVIG").AcumuladoMensual + mMAN("DVAC").AcumuladoMensual + mMAN("SEPD").AcumuladoMensual + mMAN("DPEND").AcumuladoMensual
            days = days - mMAN("DAUS").AcumuladoMensual
            days += mMAN("DIASO").AcumuladoMensual

            Dim totalDays As Double
            totalDays = dias + days

            Dim DiasMes As Integer
            DiasMes = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPE.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPE.FechaInicial))

            Dim uma As Double
            Dim umaDias As Double
            ' umaDias is the cap used only by the non-captured company 006 branch.
            uma = IIf(mCon("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            umaDias = uma * dias

            ' Captured Cap1 is a monthly figure: category C divides by 30 and others by calendar
            ' days, e.g. Cap1 600 and 15 days gives 300, or 290.32 in a 31-day month.
            If mCon("45A").Capturado Then
                If mTRA.ClaveCompania.Trim = "001" Or mTRA.ClaveCompania.Trim = "004" Then
                    If mTRA.CategoriaFactor.Trim = "C" Then
                        mCon("45A").Total = (mCon("45A").Cap1 / 30) * dias
                    Else
                        mCon("45A").Total = (mCon("45A").Cap1 / DiasMes) * dias
                    End If
                End If
                ' Company 005 only prorates for branches 005 and 012; other branches leave 45A at
                ' zero.
                If mTRA.ClaveCompania.Trim = "005" And mTRA.ClaveSucursal.Trim = "005" Then
                    If mTRA.CategoriaFactor.Trim = "C" Then
                        mCon("45A").Total = (mCon("45A").Cap1 / 30) * dias
                    Else
                        mCon("45A").Total = (mCon("45A").Cap1 / DiasMes) * dias
                    End If
                End If
                If mTRA.ClaveCompania.Trim = "005" And mTRA.ClaveSucursal.Trim = "012" Then
                    If mTRA.CategoriaFactor.Trim = "C" Then
                        mCon("45A").Total = (mCon("45A").Cap1 / 30) * dias
                    Else
                        mCon("45A").Total = (mCon("45A").Cap1 / DiasMes) * dias
                    End If
                End If
                If mTRA.ClaveCompania.Trim = "002" Or mTRA.ClaveCompania.Trim = "003" Then
                    If mTRA.CategoriaFactor.Trim = "C" Then
                        mCon("45A").Total = (mCon("45A").Cap1 / 30) * dias
                    Else
                        mCon("45A").Total = (mCon("45A").Cap1 / DiasMes) * dias
                    End If
                End If

                ' For company 006 only category S is prorated from the capture.
                If mTRA.ClaveCompania.Trim = "006" Then
                    If mTRA.CategoriaFactor.Trim = "S" Then
                        mCon("45A").Total = (mCon("45A").Cap1 / DiasMes) * dias
                    End If
                End If
            Else
                ' Example: SueldoDiario 1200 and 15 days gives 1200 x 0.1 x 15 = 1800, clipped to
                ' 1500 when the daily value is 100.
                If mTRA.ClaveCompania.Trim = "006" Then
                    If mTRA.CategoriaFactor.Trim = "C" Then
                        uma = IIf(mCon("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        umaDias = uma * dias
                        mCon("45A").Total = mTRA.SueldoDiario * 0.1 * dias
                        If mCon("45A").Total > umaDias Then mCon("45A").Total = umaDias
                    End If
                End If

            End If


            ' 45A is fully taxable and, unlike 45, 50 and 56B, is not added to PSGR or PGR1 here.
            mCon("45A").Exento = 0
            mCon("45A").Gravado = mCon("45A").Total - mCon("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When Subsidio_Incap is 0 the concept is not touched at all.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mTRA As CLS_TRABAJADORc

            mCon = mCONCEPTOS
            mTRA = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then

                ' First non-zero capture wins: Cap1 is days paid at 40% of salary (500 x 0.4 x 3 =
                ' 600), Cap2 is days at full salary, Cap3 is a direct amount; with all three zero
                ' the Total already stored is kept.
                If mCon("46").Cap1 <> 0 Then
                    mCon("46").Total = mTRA.SueldoDiario * 0.4 * mCon("46").Cap1
                ElseIf mCon("46").Cap2 <> 0 Then
                    mCon("46").Total = mTRA.SueldoDiario * mCon("46").Cap2
                ElseIf mCon("46").Cap3 <> 0 Then
                    mCon("46").Total = mCon("46").Cap3
                End If

                ' Mode 1 makes the whole amount taxable and mode 2 makes it exempt; any other
                ' non-zero mode leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    mCon("46").Exento = 0
                    mCon("46").Gravado = mCon("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    mCon("46").Exento = mCon("46").Total
                    mCon("46").Gravado = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 as the amount; if all are zero the existing
    ''' Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS

            mCon = mCONCEPTOS

            If mCon("50").Cap1 <> 0 Then
                mCon("50").Total = mCon("50").Cap1
            ElseIf mCon("50").Cap2 <> 0 Then
                mCon("50").Total = mCon("50").Cap2
            ElseIf mCon("50").Cap3 <> 0 Then
                mCon("50").Total = mCon("50").Cap3
            End If
            ' PGR1 is the accumulator d_51_ISPT_ projects, so this method must run before it for
            ' the adjustment to be taxed.
            mCon("PGR1").Total += mCon("50").Total

            mCon("50").Exento = 0
            mCon("50").Gravado = mCon("50").Total - mCon("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------

    Public Function p_56B_RembolsoInfonavit(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Same pattern as concept 50: first non-zero capture becomes Total, is added to PGR1 and
        ' is entirely taxable.
        Try

            Dim mCon As CLS_COLLECTION_CONCEPTOS
            mCon = mCONCEPTOS

            If mCon("56B").Cap1 <> 0 Then
                mCon("56B").Total = mCon("56B").Cap1
            ElseIf mCon("56B").Cap2 <> 0 Then
                mCon("56B").Total = mCon("56B").Cap2
            ElseIf mCon("56B").Cap3 <> 0 Then
                mCon("56B").Total = mCon("56B").Cap3
            End If

            mCon("PGR1").Total += mCon("56B").Total
            mCon("56B").Exento = 0
            mCon("56B").Gravado = mCon("56B").Total - mCon("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    '*******************************************************************************************
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Total is replaced by Cap1 only when the concept is captured; otherwise it is left
        ' unchanged.
        Try

            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mTRA As CLS_TRABAJADORc

            mTRA = mTRABAJADOR
            mCon = mCONCEPTOS

            If mCon("890Z").Capturado Then mCon("890Z").Total = mCon("890Z").Cap1

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function
    '*******************************************************************************************
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Same rule as 890Z: Total takes Cap1 only when captured.
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mTRA As CLS_TRABAJADORc

            mTRA = mTRABAJADOR
            mCon = mCONCEPTOS

            If mCON("590Z").Capturado Then mCON("590Z").Total = mCON("590Z").Cap1

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '*******************************************************************************************
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Prices the extra tax on amounts flagged Reglamento 86 by projecting each to a month,
        ' taxing the base monthly salary with and without it, and applying the resulting marginal
        ' rate to the whole amount; the result goes to 51B.
        Dim Actual As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Nuevo As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Adicional As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try

            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim SalarioBase As Double, ImporteBase As Double, SalarioNuevo As Double
            Dim Proyectado As Double
            Dim DiasMes As Integer
            Dim PorcProporcional As Double, ISRAdicional As Double

            mCon = mCONCEPTOS

            DiasMes = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))

            ' Base monthly income is 30 days of SueldoDiario, and its tax in Actual is the
            ' reference every projection is compared against.
            SalarioBase = mTRABAJADOR.SueldoDiario * 30 '<-- Modificado 2020-02-15
            Dim montoPTU As Double = 0
            Dim montoPTU_86 As Double = 0
            '***************************************************************************
            'SE CALCULA del periodo ACTUAL
            '***************************************************************************
            Actual.CalculoReglamento113SinSubsEmp_(SalarioBase)
            '***************************************************************************
            If mCON("51B").Capturado Then
                ' A captured 51B bypasses the whole calculation.
                mCON("51B").Total = mCON("51B").Cap1
            Else

                If mCON("08A").Reglamento = 86 Then
                    ImporteBase = mCON("08A").Total
                    ' Spreads the yearly amount over an average month, e.g. 36500 / 365 x 30.4 =
                    ' 3040; if the tax difference is 608 the rate is 0.2 and 36500 x 0.2 = 7300 is
                    ' charged.
                    Proyectado = ImporteBase / 365 * 30.4
                    SalarioNuevo = SalarioBase + Proyectado
                    Nuevo.CalculoReglamento113SinSubsEmp_(SalarioNuevo)
                    ISRAdicional = Nuevo.ISPT - Actual.ISPT
                    ' Guards the division when the amount is zero.
                    If Proyectado <> 0 Then
                        PorcProporcional = ISRAdicional / Proyectado
                        montoPTU = ImporteBase * PorcProporcional
                    Else
                        montoPTU = 0
                    End If
                Else
                    montoPTU = 0
                End If

                '-------------------------------------------------------------------------------------------------------------------------------------------------
                ' Agregado para el concepto 31 
                If mCON("31").Reglamento = 86 Then
                    ' Concept 31 only counts its non-exempt part (Total - EX31).
                    ImporteBase = mCON("31").Total - mCON("EX31").Total
                    Proyectado = ImporteBase / 365 * 30.4
                    SalarioNuevo = SalarioBase + Proyectado
                    ' Each concept is projected on top of the same base salary, not stacked on the
                    ' previous one, so each gets its own marginal rate.
                    Nuevo.CalculoReglamento113SinSubsEmp_(SalarioNuevo)
                    ISRAdicional = Nuevo.ISPT - Actual.ISPT
                    If Proyectado <> 0 Then
                        PorcProporcional = ISRAdicional / Proyectado
                        montoPTU_86 += ImporteBase * PorcProporcional
                    Else
                        montoPTU_86 += 0
                    End If
                Else
                    montoPTU_86 += 0
                End If

                ' Agregado para el concepto 31A 
                If mCON("31A").Reglamento = 86 Then
                    ImporteBase = mCON("31A").Total
                    Proyectado = ImporteBase / 365 * 30.4
                    SalarioNuevo = SalarioBase + Proyectado
                    Nuevo.CalculoReglamento113SinSubsEmp_(SalarioNuevo)
                    ISRAdicional = Nuevo.ISPT - Actual.ISPT
                    If Proyectado <> 0 Then
                        PorcProporcional = ISRAdicional / Proyectado
                        montoPTU_86 += ImporteBase * PorcProporcional
                    Else
                        montoPTU_86 += 0
                    End If
                Else
                    montoPTU_86 += 0
                End If
                '-------------------------------------------------------------------------------------------------------------------------------------------------

                mCON("51B").Total = montoPTU_86 + montoPTU
                ' A negative sum, e.g. from a tax difference below zero, is floored at zero.
                If mCON("51B").Total < 0 Then mCON("51B").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla; being Overridable, a derived class may replace this
    ''' entry point.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Projects this period's taxable income to a month, computes tax and employment credit from
    ''' the tables, and splits the net into 51 (tax due) or 51A (negative balance), with refund
    ''' handling at month end and captured overrides applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mTRA As CLS_TRABAJADORc
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mPE As CLS_PERIODO
            Dim mMAN As CLS_COLLECTION_CONCEPTOS

            mTRA = mTRABAJADOR
            mCon = mCONCEPTOS
            mPE = mPERIODO
            mMAN = mANUALES

            Dim CreditoPorSubEmpleo As Double
            Dim DiasProyecta As Double, DiasActual As Double, DiasTotal As Double
            Dim Proyectado As Double
            Dim LimInf As Double, CuotaFija As Double, Excedente As Double
            Dim TExcedente As Double
            Dim ValorIsrProyectado As Double, IsrDeterminado As Double
            DiasProyecta = gPARAMS02.DiasProyecta

            'INICIO Importes netos proyectados.

            'PARA CALCULAR EL ISRPTU FALTO DAUS E INCAP

            DiasTotal = mCon("DVIG").Total + mCon("SEPD").Total + mCon("DPEND").Total + mCon("DVAC").Total + mCon("DIASC").Total
            ' These days use DIASC and do not add DIASO, unlike the voucher methods.
            DiasTotal = DiasTotal - mCon("DAUS").Total

            DiasActual = mMAN("DVIG").AcumuladoMensual + mMAN("SEPD").AcumuladoMensual + mMAN("DPEND").AcumuladoMensual + mMAN("DVAC").AcumuladoMensual + mMAN("DIASC").AcumuladoMensual
            DiasActual = DiasActual - mMAN("DAUS").AcumuladoMensual

            Dim DiasNetos As Double
            DiasNetos = DiasTotal + DiasActual

            ' With no current taxable income the tax concepts are zeroed rather than computed from
            ' earlier periods alone.
            If mCon("PGR1").Total + mCon("PSGR").Total > 0 Then
                'Se agrega esta condicion para que muestre mas de una linea, esto se hace
                'ya que los que tenian percepciones anteriores tambien creaba la linea del 
                'subsidio y el impuesto sobre la renta, esto incita confusion.

                'Esto es porque hay empleados cuya nomina actual es cero, pero el sustraer 
                'los anteriores hay negativos y no muestra el ISR que hubiera generado en la
                'nomina actual.
                If mPE.IsMesFin Then
                    ' At month end the base is the real month total (accumulated plus current);
                    ' otherwise it is scaled to DiasProyecta days, e.g. 5000 over 15 days with
                    ' 30.4 gives 10133.33, and DiasTotal <= 0 gives 0.
                    Proyectado = IIf(DiasTotal > 0, mMAN("PGR1").AcumuladoMensual + mCon("PGR1").Total + mMAN("PSGR").AcumuladoMensual + mCon("PSGR").Total, 0)
                Else
                    Proyectado = IIf(DiasTotal > 0, (mMAN("PGR1").AcumuladoMensual + mCon("PGR1").Total + mMAN("PSGR").AcumuladoMensual + mCon("PSGR").Total) / DiasTotal * DiasProyecta, 0)
                End If
                ' A captured PGR1 replaces both the accumulator and the projected base.
                If mCon("PGR1").Cap1 <> 0 Then
                    mCon("PGR1").Total = mCon("PGR1").Cap1
                    Proyectado = mCon("PGR1").Total
                ElseIf mCon("PGR1").Cap2 <> 0 Then
                    mCon("PGR1").Total = mCon("PGR1").Cap2
                    Proyectado = mCon("PGR1").Total
                ElseIf mCon("PGR1").Cap3 <> 0 Then
                    mCon("PGR1").Total = mCon("PGR1").Cap3
                    Proyectado = mCon("PGR1").Total
                End If

                ' Each table row is selected by the projected amount; the 113 row gives the tax
                ' bracket and the 115 row the credit.
                Dim ISR_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Proyectado)
                Dim ISR_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Proyectado)
                Dim ISR_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Proyectado)
                'SE TRAEN LOS SIGUIENTES DATOS DE LA BASE DE DATOS
                LimInf = ISR_113.LimiteInferior
                CuotaFija = ISR_113.CuotaFija
                Excedente = ISR_113.Excedente / 100
                ' Bracket formula: (Proyectado - LimInf) x rate% + CuotaFija, e.g. (10000 - 8000)
                ' x 0.20 + 500 = 900.
                TExcedente = (Proyectado - LimInf) * Excedente + CuotaFija
                'ISR PROYECTADO

                ValorIsrProyectado = TExcedente
                ' At month end the tax already booked in IMP1 this month is subtracted; otherwise
                ' the monthly tax is scaled back to the period, e.g. 900 / 30.4 x 15 = 444.08.
                If mPE.IsMesFin Then
                    ValorIsrProyectado = ValorIsrProyectado - mMAN("IMP1").AcumuladoMensual
                Else
                    ValorIsrProyectado = (TExcedente / DiasProyecta) * DiasTotal
                End If

                mCon("IMP1").Total = ValorIsrProyectado
                ' A captured IMP1 overrides the computed tax but still feeds the 51/51A split
                ' below.
                If mCon("IMP1").Capturado Then
                    mCon("IMP1").Total = mCon("IMP1").Cap1
                End If

                'SUBSIDIO AL EMPLEO CAUSADO
                mCon("SUBS").Total = 0

                ' The credit amount is the CuotaFija of the table 115 row for the projected
                ' income.
                CreditoPorSubEmpleo = ISR_115.CuotaFija 'TABLA CRÉDITO AL SALARIO 2020

                If mPE.IsMesFin Then
                    ' At month end the credit already booked this month is subtracted and the rest
                    ' prorated by DiasTotal over the period's length.
                    CreditoPorSubEmpleo -= mMAN("CRED").AcumuladoMensual
                    CreditoPorSubEmpleo = (CreditoPorSubEmpleo / mPE.Dias) * DiasTotal
                Else
                    CreditoPorSubEmpleo = (CreditoPorSubEmpleo / DiasProyecta) * DiasTotal
                End If

                mCon("CRED").Total = CreditoPorSubEmpleo
                If mCon("CRED").Capturado Then
                    mCon("CRED").Total = mCon("CRED").Cap1
                End If
            Else
                mCon("IMP1").Total = 0
                mCon("SUBS").Total = 0
                mCon("CRED").Total = 0
            End If

            'ISR POR CALCULAR EN EL SIGUIENTE CALCULO.
            IsrDeterminado = mCon("IMP1").Total - mCon("CRED").Total

            ' A positive net goes to 51 and a negative one is kept negative in 51A; an exact zero
            ' leaves both concepts with their previous values.
            If IsrDeterminado > 0 Then
                mCon("51").Total = IsrDeterminado
                mCon("51A").Total = 0
            ElseIf IsrDeterminado < 0 Then
                mCon("51").Total = 0
                mCon("51A").Total = IsrDeterminado
            End If

            ' At month end a negative IMP1 is either refunded or cleared, depending on the
            ' worker's Aplica_Dev_ISR flag.
            If mPE.IsMesFin And mCon("PERC").Total > 0 Then
                '//////////////////////////////////////////////////////////////////////////////////
                'DEVOLVER ISR CALCULADO CUANDO ES FINIQUITO
                '//////////////////////////////////////////////////////////////////////////////////

                Dim TotalDiasMes As Integer
                TotalDiasMes = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPE.FechaInicial), _
                Microsoft.VisualBasic.DateAndTime.Month(mPE.FechaInicial))

                Dim DiasTrabajados As Double = 0
                DiasTrabajados += (mCon("DVIG").Total + mCon("SEPD").Total + mCon("DPEND").Total + mCon("DVAC").Total)
                ' DINCAP is subtracted as an absolute value, so it reduces worked days whether
                ' stored positive or negative.
                DiasTrabajados -= (mCon("DAUS").Total + IIf(mCon("DINCAP").Total < 0, mCon("DINCAP").Total * -1, mCon("DINCAP").Total))
                DiasTrabajados += (mMAN("DVIG").AcumuladoMensual + mMAN("SEPD").AcumuladoMensual + mMAN("DPEND").AcumuladoMensual + mMAN("DVAC").AcumuladoMensual)
                DiasTrabajados -= (mMAN("DAUS").AcumuladoMensual + IIf(mMAN("DINCAP").AcumuladoMensual < 0, mMAN("DINCAP").AcumuladoMensual * -1, mMAN("DINCAP").AcumuladoMensual))

                ' With refunds enabled, 800 receives the negative tax as a positive amount and 51A
                ' the credit prorated by days worked, e.g. CRED 300 x 15 / 30 gives 51A = -150.
                If mTRA.Aplica_Dev_ISR And mCon("IMP1").Total < 0 Then
                    mCon("800").Total = mCon("IMP1").Total * -1
                    mCon("51").Total = 0
                    mCon("51A").Total = (mCon("CRED").Total / TotalDiasMes * DiasTrabajados) * -1
                    If mCon("PERC").Total <= 0 Then
                        mCon("IMP1").Total = 0
                        mCon("CRED").Total = 0
                        mCon("800").Total = 0
                    End If
                ElseIf mTRA.Aplica_Dev_ISR = False And mCon("IMP1").Total < 0 Then
                    mCon("IMP1").Total = 0
                    mCon("CRED").Total = 0
                    mCon("51").Total = 0
                    mCon("51A").Total = 0
                End If
            End If

            ' Captured values for 51 and 51A are applied last; if both are captured, 51A wins and
            ' 51 ends at zero.
            If mCon("51").Capturado Then
                mCon("51").Total = mCon("51").Cap1
                mCon("51A").Total = 0
            End If

            If mCon("51A").Capturado Then
                mCon("51").Total = 0
                mCon("51A").Total = mCon("51A").Cap1
            End If

        Catch ex As Exception
            ' The message carries the worker key; tax concepts written before the failure keep
            ' their values.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
