' Computes the deduction concepts for one worker's payroll period. Every method reads and writes a
' shared concepts collection in place, keyed by concept code. The social security quota (52) is
' built from day counts, the worker's integrated daily wage and the newest row of a rate table.
' The INFONAVIT credit discount (56) is chosen by credit type: a percentage from a table, a fixed
' monthly amount or a multiple of a daily base. Most other methods only copy a captured amount or
' mirror another concept's total, and several depend on totals such as 45, 42, 51 or 52 holding
' their final values when they run. Each method catches its own exceptions, shows the message in a
' message box and returns without rethrowing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills concept 52 and its share 52A for one worker and period. The operacion argument matters
    ''' only for the extra-day rule below, where only "N" grants the day. A captured concept takes
    ''' its first nonzero capture; otherwise the total is the sum of five rate-based parts computed
    ''' from day counts and the integrated daily wage.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO, aUNIDAD As String
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS, kMANUALES As CLS_COLLECTION_CONCEPTOS
            Dim rPor121 As DataRow(), kRow As DataRow, SmBase As Double, SdiTopeExcedente As Double, cea As Double, vCEA As Double, prop25Pct As Double
            Dim DiasAus As Integer, VecesSm As Double, Esm As Double

            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO
            kTRABAJADOR = mTRABAJADOR
            kMANUALES = mANUALES
            ' The daily base is the UMA when concept 52 is flagged "SI", otherwise the minimum
            ' wage. It scales the three-times threshold and the two capped bases further down.
            SmBase = IIf(kCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vCEA = IIf(kCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' desgloce manual
            Dim Periodo = Year(mPERIODO.FechaInicial)
            ' Despite its name, this holds the number of days in the month in which the period
            ' starts, so it is 31 for a period starting in January or March.
            Dim LastDayFebrero = DateTime.DaysInMonth(Periodo, Month(mPERIODO.FechaInicial))

            Dim diasAusMANUAL As Integer
            Dim diasAusNOMINA As Integer
            Dim total As Integer
            Dim Periodoporcada As Integer
            Dim zFIN As Integer = 0


            ' Manual absence days are the monthly accumulated DAUS minus the manually accumulated
            ' incapacity, DIASM and DIAST days.
            diasAusMANUAL = CInt(mANUALES.Item("DAUS").AcumuladoMensual)
            diasAusMANUAL = diasAusMANUAL - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)

            If zFIN >= 7 Then
                diasAusMANUAL = diasAusMANUAL - 7
            Else
                diasAusMANUAL = 0
            End If


            ' Payroll absence days come from the period's own concepts: DAUS minus incapacity,
            ' DIASM and DIAST. Example: DAUS 3 and DINCAP 2, with the others at 0, gives 1.
            diasAusNOMINA = CInt(mCONCEPTOS.Item("DAUS").Total)
            diasAusNOMINA = diasAusNOMINA - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

            total = diasAusMANUAL + diasAusNOMINA

            total = IIf((total) < 0, 0, total)
            '/////////////////////variables de dias vigentes / pendientes
            Dim dvigpen As Integer
            ' Valid plus pending days form the day base that every quota part starts from.
            dvigpen = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total)

            Dim iValorBaseFaIncap As Integer = 0
            ' One extra day is added to the base only when all of these hold: the start month has
            ' 31 days, the period category starts with Q or M, the period closes the month, the
            ' worker's category factor is C, the confianza payment parameter is on, and operacion
            ' is "N". Any other combination leaves the value at 0.
            If LastDayFebrero = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True Then
                If kTRABAJADOR.CategoriaFactor = "C" Then
                    If gPARAMS02.PagoConfianza = True Then
                        If operacion = "N" Then
                            iValorBaseFaIncap = 1
                        End If
                    End If
                End If
            End If

            mCONCEPTO = mCONCEPTOS("52")


            'dvigente pendiente
            dvigpen = dvigpen + iValorBaseFaIncap


            ' The excess, cash and pensioner parts use three identical counts: the base days minus
            ' incapacity, DIASM and DIAST days. The two capped parts also subtract payroll
            ' absences. Example: base 15, DINCAP 2 and payroll absences 1 give 13 here and (15 -
            ' 1) - 2 = 12 for those two counts.
            Dim DVIGENTE As Integer = (CInt(dvigpen - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)))

            Dim DVIGENTEK As Integer = (CInt(dvigpen - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)))

            Dim DVIGENTECK As Integer = (CInt(dvigpen - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)))

            Dim DVIGENTESF As Integer = (CInt((dvigpen - diasAusNOMINA) - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)))

            Dim DVIGENTE22 As Integer = (CInt((dvigpen - diasAusNOMINA) - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)))

            ' Each count is clamped at zero, so incapacity days that exceed the base cannot
            ' produce a negative part.
            DVIGENTE = IIf(DVIGENTE < 0, 0, DVIGENTE)
            DVIGENTEK = IIf(DVIGENTEK < 0, 0, DVIGENTEK)
            DVIGENTECK = IIf(DVIGENTECK < 0, 0, DVIGENTECK)
            DVIGENTESF = IIf(DVIGENTESF < 0, 0, DVIGENTESF)
            DVIGENTE22 = IIf(DVIGENTE22 < 0, 0, DVIGENTE22)
            ' With a capture, Cap1 wins over Cap2, which wins over Cap3. Only a Cap1 amount is
            ' also added to DNOM, and 52A is left untouched on this path.
            If mCONCEPTO.Capturado Then 'Begin IF1
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    mCONCEPTOS("DNOM").Total += mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                'End IF1
                If kTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS("52").Total = 0
                    Exit Function
                End If

                Dim fact As Double
                Dim prop10 As Double
                'Prop10=prima dominical / días
                Dim sueldoIntegradoTope As Double
                Dim cpt As Double, pdt As Double, crpt As Double, ivt As Double, cvt As Double
                Dim cvst As Integer, ivst As Integer

                fact = ((mCONCEPTOS("DVAC").Total) * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365


                '21 incentivo vacaciones + PRIMA DE ANTIGÜEDAD 30
                prop10 = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / dvigpen
                sueldoIntegradoTope = kTRABAJADOR.SueldoIntegrado
                'tabla de porcentajes ist
                rPor121 = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If rPor121.Length > 0 Then
                    kRow = rPor121(0)
                    'Axuxilio para variables
                    'prestaciones de cuota fiJA por trabajador
                    cpt = IIf(Not IsDBNull(kRow("cpt")), kRow("cpt"), 0)
                    'prestacion en especie cuota fija
                    pdt = IIf(Not IsDBNull(kRow("pdt")), kRow("pdt"), 0)
                    'cuota fija aportada por el patron
                    crpt = IIf(Not IsDBNull(kRow("crpt")), kRow("crpt"), 0)
                    'prestaciones excedente con cuota adicional entre 3 sm.
                    ivt = IIf(Not IsDBNull(kRow("ivt")), kRow("ivt"), 0)
                    'prestacion en especie excedente al sm cuota de 1.1 % entre 3 sm
                    cvt = IIf(Not IsDBNull(kRow("cvt")), kRow("cvt"), 0)
                    ' As with the rates above, a null column counts as 0. The values cvst and ivst
                    ' are whole multiples of the daily base that cap the wage for the two capped
                    ' parts.
                    cvst = IIf(Not IsDBNull(kRow("cvst")), kRow("cvst"), 0)
                    ivst = IIf(Not IsDBNull(kRow("ivst")), kRow("ivst"), 0)
                End If
                ' Only the part of the integrated wage above three times the daily base bears this
                ' rate, and a negative result is floored at 0. Example: wage 500, base 100, rate
                ' 0.4 and 13 days give (500 - 300) x 0.004 x 13 = 10.4.
                SdiTopeExcedente = (sueldoIntegradoTope - SmBase * 3) * (cpt / 100) * DVIGENTE
                If SdiTopeExcedente < 0 Then SdiTopeExcedente = 0
                ' The next two parts apply their rates to the whole integrated wage over the same
                ' day count.
                cea = sueldoIntegradoTope * (pdt / 100) * DVIGENTEK
                prop25Pct = sueldoIntegradoTope * (crpt / 100) * DVIGENTECK

                ' The wage for this part is capped at ivst times the daily base and uses the day
                ' count that excludes payroll absences. Example: with ivst 25 and base 100, any
                ' wage of 2500 or more is taken as 2500, and a lower wage is used as is.
                If kTRABAJADOR.SueldoIntegrado >= (ivst * SmBase) Then
                    VecesSm = SmBase * ivst * (ivt / 100) * DVIGENTESF
                Else
                    VecesSm = kTRABAJADOR.SueldoIntegrado * (ivt / 100) * DVIGENTESF
                End If

                ' The same cap rule applies here, with cvst as the multiple and cvt as the rate.
                If kTRABAJADOR.SueldoIntegrado >= (cvst * SmBase) Then
                    Esm = SmBase * cvst * (cvt / 100) * DVIGENTE22
                Else
                    Esm = kTRABAJADOR.SueldoIntegrado * (cvt / 100) * DVIGENTE22
                End If

                If SdiTopeExcedente < 0 Then SdiTopeExcedente = 0
                ' Concept 52 is the sum of all five parts, while 52A keeps only the two capped
                ' parts, so on this path 52A is a portion of 52.
                mCONCEPTOS.Item("52").Total = SdiTopeExcedente + cea + prop25Pct + VecesSm + Esm
                mCONCEPTOS("52A").Total = VecesSm + Esm
            End If  'If mCONCEPTO.Capturado Then 'Begin IF1
        Catch ex As Exception
            ' The concepts keep whatever totals were assigned before the failure.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 52A keeps the total left by d_52 unless it is captured, in which case Cap1 replaces
    ''' it. Exento and Gravado are set to zero on every run, whether or not it is captured.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS, kMANUALES As CLS_COLLECTION_CONCEPTOS

            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO
            kTRABAJADOR = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS("52A")
            If mCONCEPTO.Capturado Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
            End If
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 52D gets a total only from a Cap1 capture. Its Exento and Gravado are zeroed on
    ''' every run.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS, kMANUALES As CLS_COLLECTION_CONCEPTOS
            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO
            kTRABAJADOR = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS("52D")
            If mCONCEPTO.Capturado Then _
                mCONCEPTO.Total = mCONCEPTO.Cap1

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concepts 53 and 45 are kept equal. A capture writes Cap1 into both; otherwise 53 copies the
    ''' current total of 45, so 45 must be final before this runs.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO
            kTRABAJADOR = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS("53")

            If mCONCEPTO.Capturado Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
                mCONCEPTOS("45").Total = mCONCEPTO.Cap1
                Exit Function
            End If
            mCONCEPTO.Total = mCONCEPTOS("45").Total
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53A gets a total only from a Cap1 capture. Exento and Gravado are zeroed on every
    ''' run.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS, kMANUALES As CLS_COLLECTION_CONCEPTOS
            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO
            kTRABAJADOR = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS("53A")
            If mCONCEPTO.Capturado Then _
                mCONCEPTO.Total = mCONCEPTO.Cap1

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53B gets a total only from a Cap1 capture. Unlike 53A, its Exento and Gravado are
    ''' left as they are.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim kMANUALES As CLS_COLLECTION_CONCEPTOS

            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO
            kTRABAJADOR = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS("53B")
            If mCONCEPTO.Capturado Then _
                mCONCEPTO.Total = mCONCEPTO.Cap1

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 53C follows the same rule as 53B: only a Cap1 capture sets the total, and Exento and
    ''' Gravado are not reset.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim kMANUALES As CLS_COLLECTION_CONCEPTOS
            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO
            kTRABAJADOR = mTRABAJADOR

            mCONCEPTO = mCONCEPTOS("53C")
            If mCONCEPTO.Capturado Then _
                mCONCEPTO.Total = mCONCEPTO.Cap1

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture wins for concept 53D. Otherwise only month-end periods of company "002" with
    ''' factor type SPA, SNA or SMB get one thousandth of concept 53; example: 53 at 1000 gives 1.
    ''' For every other worker the previous total stays unchanged.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            kCONCEPTOS = mCONCEPTOS

            kTRABAJADOR = mTRABAJADOR
            kPERIODO = mPERIODO

            mCONCEPTO = mCONCEPTOS("53D")

            If mCONCEPTO.Capturado Then 'Begin IF1
                mCONCEPTO.Total = mCONCEPTO.Cap1
                Exit Function
            End If 'End IF1

            If kTRABAJADOR.ClaveCompania.Trim = "002" Then 'Begin IF2
                If kPERIODO.IsMesFin = True Then 'BEGIN IF3 
                    If kTRABAJADOR.TipoFactor.Trim = "SPA" Or kTRABAJADOR.TipoFactor.Trim = "SNA" Or kTRABAJADOR.TipoFactor.Trim = "SMB" Then
                        mCONCEPTO.Total = kCONCEPTOS("53").Total * 0.001
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' With a capture, only a nonzero Cap1 is written to 54 and 54A; a zero Cap1 returns and leaves
    ''' both as they were. Otherwise both copy concept 42, and payroll type 6 then zeroes them both.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS, Mfecha As Date

            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO
            kTRABAJADOR = mTRABAJADOR


            mCONCEPTO = mCONCEPTOS("54")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    mCONCEPTOS("54A").Total = mCONCEPTO.Cap1
                End If
                Exit Function
            End If

            mCONCEPTO.Total = mCONCEPTOS("42").Total
            mCONCEPTOS("54A").Total = mCONCEPTOS("42").Total

            'Fondo Ahorro Trabajadores Directivos
            If kPERIODO.TipoNomina = 6 Then
                mCONCEPTO.Total = 0
                mCONCEPTOS("54A").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54D changes only when captured, taking Cap1.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS, Mfecha As Date

            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO
            kTRABAJADOR = mTRABAJADOR


            mCONCEPTO = mCONCEPTOS("54D")
            If mCONCEPTO.Capturado Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture wins for concept 55. Otherwise the pension base is the sum of 51, 51B and 51C. It
    ''' is passed with PERC, 51A, 52 and NOGR to the shared calculation, so those totals must be
    ''' final before this runs.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim aUNIDAD As String, pension As Double

            kTRABAJADOR = mTRABAJADOR
            kCONCEPTOS = mCONCEPTOS
            kPERIODO = mPERIODO



            mCONCEPTO = mCONCEPTOS("55")
            If mCONCEPTO.Capturado Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
                Exit Function
            End If
            pension = mCONCEPTOS("51").Total + mCONCEPTOS("51B").Total + mCONCEPTOS("51C").Total
            ' The worker's basic kardex is loaded just before the calculation reads the worker's
            ' company and key.
            kTRABAJADOR.LoadKardexBasico()
            mCONCEPTO.Total = CLS_CONCEPTO.CalculaPensionAlimenticia(kTRABAJADOR.ClaveCompania, kTRABAJADOR.Clave, kPERIODO.TipoNomina, kPERIODO.Clave, mCONCEPTOS("PERC").Total, pension, mCONCEPTOS("51A").Total, mCONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS("NOGR").Total)
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Concept 56 uses the same capture precedence as d_52. Otherwise an INFONAVIT movement type of
    ''' 1 zeroes it, credit types 1 to 4 compute it from a day count, and any other type leaves the
    ''' total unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim kTRABAJADOR As CLS_TRABAJADORc
        Dim kPERIODO As CLS_PERIODO
        Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS, kMANUALES As CLS_COLLECTION_CONCEPTOS
        Dim aCTOR As Double, aUNIDAD As String
        Dim base As Double
        Dim SbcInfonavit As Double

        Dim Dias As Double, Diasbimest As Double
        Dim DiasAusNOMI As Double, Mult As Double, Adicional As Double, Dpend As Double
        Dim spl As String, aux As System.Data.DataRow(), addNOMI As Integer
        Dim Mfecha As Date
        Dim Des As Double = 0
        Dim rDescuentoInf As System.Data.DataRow()
        Dim smInfonavit As Double, saminf As Double, sb As Integer
        Dim LastDayFebrero As Double
        Dim ValorBaseFaIncap As Integer = 0

        Try
            kPERIODO = mPERIODO
            kMANUALES = mANUALES
            kTRABAJADOR = mTRABAJADOR

            ' Category "C" always counts a 30-day month. Others use the real length of the start
            ' month, which scales the monthly amounts.
            LastDayFebrero = IIf(kTRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(kPERIODO.FechaInicial.Year, kPERIODO.FechaInicial.Month))
            ' Unlike d_52, this extra-day rule does not depend on an operation code.
            If DateTime.DaysInMonth(kPERIODO.FechaInicial.Year, kPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True Then
                If kTRABAJADOR.CategoriaFactor = "C" Then
                    If gPARAMS02.PagoConfianza = True Then
                        ValorBaseFaIncap = 1
                    End If
                End If

            End If

            mCONCEPTO = mCONCEPTOS("56")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    mCONCEPTO.Total = 0
                Else

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then 'Begin IF2
                        ' Proportional credits start from the worker's INFONAVIT day count. One
                        ' day is subtracted for each absence row of type F, O, P, R or S and each
                        ' incapacity row of type I, M or T, counting from the credit start date to
                        ' the period end. The result is floored at 0.
                        If mTRABAJADOR.InfonavitProporcional Then 'Begin IF3
                            Dias = mTRABAJADOR.DiasCalculoInfonavit
                            spl = "(cve146='" & kTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(kTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(kPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            aux = MOD_TABLAS.gdtFALTAS.Select(spl)
                            addNOMI = aux.Length
                            spl = "(CLAVE_TRABAJADOR='" & kTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(kTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(kPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            aux = MOD_TABLAS.gdtINCAPACIDADES.Select(spl)

                            addNOMI += aux.Length
                            Dias -= addNOMI
                            If Dias <= 0 Then Dias = 0
                        Else
                            ' Non-proportional credits count nominal, vacation, DIASC, pending and
                            ' SEPD days, plus the extra day decided above.
                            Dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            Dias += ValorBaseFaIncap
                        End If 'End IF3
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'Begin IF4
                            ' Credits granted on or before the cutoff in this comparison take
                            ' their percentage from the discount table. Later credits use
                            ' ValorCredito directly as the percentage.
                            If kTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then 'Begin IF5
                                saminf = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' The wage is expressed as a multiple of the daily base, and the
                                ' row is the one whose lower bound is below that multiple and
                                ' whose upper bound is at or above it. Example: wage 350 and base
                                ' 100 give 3.5, which falls in a row from 3 to 4. ValorCredito 20,
                                ' 25 or 30 selects the column; any other value is used as the
                                ' percentage itself. With no matching row Des stays 0, so the
                                ' discount is 0.
                                smInfonavit = kTRABAJADOR.SueldoIntegrado / saminf
                                rDescuentoInf = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & smInfonavit & " AND Rango_superior >= " & smInfonavit)

                                If rDescuentoInf.Length > 0 Then
                                    If kTRABAJADOR.ValorCredito = 20 Then
                                        Des = rDescuentoInf(0).Item("20%")
                                    ElseIf kTRABAJADOR.ValorCredito = 25 Then
                                        Des = rDescuentoInf(0).Item("25%")
                                    ElseIf kTRABAJADOR.ValorCredito = 30 Then
                                        Des = rDescuentoInf(0).Item("30%")
                                    Else
                                        Des = mTRABAJADOR.ValorCredito
                                    End If
                                End If

                            Else
                                Des = mTRABAJADOR.ValorCredito
                            End If 'End IF5
                            ' Percentage credits apply Des to the integrated wage over the counted
                            ' days. Example: Des 20, wage 400 and 15 days give 20 x 6000 / 100 =
                            ' 1200.
                            mCONCEPTO.Total = (Des) * (mTRABAJADOR.SueldoIntegrado * Dias) / 100
                            base = kTRABAJADOR.SueldoIntegrado * LastDayFebrero * ((Des / 100))

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' For type 2, ValorCredito is a monthly amount spread over the month
                            ' length. Example: 3000 over a 30-day month for 15 days gives 1500.
                            mCONCEPTO.Total = (mTRABAJADOR.ValorCredito) / LastDayFebrero * Dias
                            base = mTRABAJADOR.ValorCredito
                            base = (base / 30) * LastDayFebrero

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' For type 3, ValorCredito is a multiple of a daily base: the subsidy
                            ' factor when it is positive, otherwise the UMA or the minimum wage,
                            ' as flagged on concept 56. The bimonthly amount is base x
                            ' ValorCredito x 2 over the bimester days, times the counted days.
                            ' Example: 100 x 10 x 2 / 60 x 15 = 500.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim FS
                                FS = gPARAMS02.FactorSubcidio
                                mCONCEPTO.Total = ((FS * mTRABAJADOR.ValorCredito) * 2 / kPERIODO.Dias_Bim) * Dias
                                base = FS * mTRABAJADOR.ValorCredito
                                base = (base / 30) * LastDayFebrero
                            Else
                                saminf = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                mCONCEPTO.Total = (saminf * mTRABAJADOR.ValorCredito * 2 / kPERIODO.Dias_Bim) * Dias
                                base = saminf * mTRABAJADOR.ValorCredito
                                base = (base / 30) * LastDayFebrero

                            End If

                        End If 'End IF4
                    End If  'End IF2
                End If
            End If
        Catch ex As Exception
            ' Any failure is only reported, and concept 56 keeps whatever total it already had.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 56B changes only when captured, taking Cap1.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim kTRABAJADOR As CLS_TRABAJADORc
            Dim kPERIODO As CLS_PERIODO
            Dim kCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            kCONCEPTOS = mCONCEPTOS

            kTRABAJADOR = mTRABAJADOR
            kPERIODO = mPERIODO


            mCONCEPTO = mCONCEPTOS("56B")
            If mCONCEPTO.Capturado Then 'Begin IF1
                mCONCEPTO.Total = mCONCEPTO.Cap1
            End If 'End IF1
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


End Class
End Namespace
