' Computes payroll concept totals for one worker and period, and each method reads and writes
' entries of a shared concept collection keyed by short codes. The vacation, vacation-premium and
' 2% provisions start from day counts already stored under keys such as "DNOM", "SEPD", "DPEND"
' and "DAUS", multiplied by the worker's daily wages. The totals methods sum concepts of type "P"
' or "D". The net-pay method then reads the "PERC" and "DEDU" results, so those sums must run
' before it. Vacation days and the premium percentage come from the first dbTIPOSINTEGRACION row
' that matches the worker type and seniority. Every method except fnUltimoAniversario catches its
' exceptions, shows the message in a message box and does not rethrow.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
#Region "Imports"
Imports System.Windows.Forms

Imports LORVAVEX.ZALBENO.MOD_GLOBAL
#End Region

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO


    '||======================================================================================================================================
    '||IMPLEMENTACION
    '||======================================================================================================================================

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPer As CLS_PERIODO = mPERIODO
            Dim lValor As Double
            Dim lAntiguedad As Integer
            Dim DiasVac As Integer
            Dim lFac As Integer
            Dim lCondQna As Integer
            Dim LSAR As Double
            Dim DiasProv, DiasPeriodo As Integer
            Dim DR As DataRow()

            lCondQna = IIf(Mid(lPer.Categoria, 1, 1) = "S", 1, 0)
            ' DiasPeriodo is the number of days in the calendar month of the period start. A
            ' period starting any day in January gives 31.
            DiasPeriodo = DateTime.DaysInMonth(Year(lPer.FechaInicial), Month(lPer.FechaInicial))

            DiasProv = 0
            ' One extra provision day is added only when that month has 31 days, the category
            ' starts with "Q", the period is flagged as month end, the trimmed worker type starts
            ' with "C" and gPARAMS02.PagoConfianza is set. Because And evaluates every operand,
            ' TipoTrabajador.Trim() runs even when earlier tests are false.
            If DiasPeriodo = 31 And _
                Mid(lPer.Categoria, 1, 1) = "Q" _
                And lPer.IsMesFin And _
                Mid(lTrab.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                DiasProv = 1

            End If

            ' Completed years at the period end, plus 1.
            lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Seniority is compared as quoted text, and single quotes in the worker type are
            ' doubled so the DataTable filter stays valid. A worker with 3 completed years looks
            ' up antiguedad '4'.
            DR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & lAntiguedad & "'")

BuscaDias:
            ' If no row matches, lValor stays 0, and PVAC is still written as 0 below.
            If DR.Length > 0 Then

                DiasVac = DR(0)("dias_vacaciones")
                ' The / operator gives a Double, so a fraction of a day is kept. For example, 12
                ' vacation days, DNOM+SEPD+DPEND = 15, no extra day and a daily wage of 500 give
                ' 12/365*15*500 = 246.58.
                lValor = ((DiasVac / 365) * (lcCONCEPTOS("DNOM").Total + lcCONCEPTOS("SEPD").Total + lcCONCEPTOS("DPEND").Total + DiasProv)) * mTRABAJADOR.SueldoDiario

            End If

Graba:
            ' The write is the last step, so an exception raised earlier leaves PVAC with whatever
            ' value it held before.
            lcCONCEPTOS("PVAC").Total = lValor


        Catch objException As Exception

            ' The exception is only shown, not rethrown, so the caller carries on with the
            ' remaining calculations.
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & objException.Message)

        End Try

    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPer As CLS_PERIODO = mPERIODO
            Dim lValor As Double
            Dim lCondQna As Integer
            Dim LSAR As Integer
            Dim DiasProv, DiasPeriodo As Integer
            Dim DR As DataRow()

            DiasPeriodo = DateTime.DaysInMonth(Year(lPer.FechaInicial), Month(lPer.FechaInicial))

            DiasProv = 0
            ' This uses the same extra-day rule as the vacation provision, so both provisions
            ' agree on the 31-day month-end case.
            If DiasPeriodo = 31 And Mid(lPer.Categoria, 1, 1) = "Q" And lPer.IsMesFin And Mid(lTrab.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then DiasProv = 1
            ' LSAR is an Integer, so the DAUS total is rounded to a whole number. DAUS is written
            ' from the worker's absence days by c_NO_CALCULADO_INCAPACITADO.
            LSAR = lcCONCEPTOS("DAUS").Total
            ' For example, SueldoIntegrado 600, 15 period days, no extra day and 2 absence days
            ' give 600 * 13 * 0.02 = 156.
            lValor = mTRABAJADOR.SueldoIntegrado * (lPer.Dias + DiasProv - LSAR) * 0.02

Graba:
            lcCONCEPTOS("SAR").Total = lValor

        Catch objException As Exception

            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & objException.Message)

        End Try

    End Function


    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasVac As Integer
            Dim Porcentaje, lValor As Double
            Dim lAntiguedad As Integer
            Dim lFac As Integer
            Dim DR As DataRow()

            ' lFac is computed here but the premium below does not depend on it.
            lFac = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' This is the same lookup as the vacation provision. It also reads porcentaje_prima,
            ' which is stored as a whole percentage.
            DR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & lAntiguedad & "'")

BuscaDias:
            If DR.Length > 0 Then
                DiasVac = DR(0)("dias_vacaciones")
                Porcentaje = DR(0)("porcentaje_prima")
                ' Unlike PVAC, no extra provision day is added. For example, 12 days, 15 worked
                ' days, a daily wage of 500 and a 25 percentage give 246.58 * 0.25 = 61.64.
                lValor = ((DiasVac / 365) * (lcCONCEPTOS("DNOM").Total + lcCONCEPTOS("SEPD").Total + lcCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (Porcentaje / 100)
            End If


Graba:
            lcCONCEPTOS("PROPV").Total = lValor

        Catch objException As Exception

            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & objException.Message)

        End Try

    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The three accumulators are cleared first so that a repeated run does not add on top
            ' of earlier totals.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each lCon As CLS_CONCEPTO In mCONCEPTOS
                ' A trailing comma is appended so that a key matches an entry of the
                ' comma-separated Conceptos2pSn list. For example, "P02" becomes "P02," and is
                ' found in "P01,P02,". Each list entry therefore needs a trailing comma, including
                ' the last one.
                Dim Clave As String = lCon.Clave.Trim() & ","

                ' InStr returns the match position, and any nonzero position counts as True. Only
                ' nonzero, totalizing "P" concepts add to the 2% amount and its base.
                If InStr(gPARAMS02.Conceptos2pSn, Clave) And lCon.TipoConcepto.Trim() = "P" And lCon.Total <> 0 And lCon.Totaliza Then
                    mCONCEPTOS("2%SN").Total += lCon.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += lCon.Total
                End If

                ' Here both the trimmed key and the IETU list, with its spaces removed, are
                ' wrapped in commas, so only whole keys match. No type or Totaliza filter applies,
                ' so any listed concept adds to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & lCon.Clave.Trim() & ",") Then
                    mCONCEPTOS("BIETU").Total += lCon.Total
                End If

            Next

        Catch objException As Exception

            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & objException.Message)

        End Try

    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' PERC sums every totalizing "P" concept. NOGR sums the "P" concepts of class AJUSTE
            ' whether or not they totalize.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each lCon As CLS_CONCEPTO In mCONCEPTOS
                If lCon.TipoConcepto.Trim() = "P" And lCon.Totaliza Then
                    mCONCEPTOS("PERC").Total += lCon.Total
                End If

                If lCon.TipoConcepto.Trim() = "P" And lCon.ClaseCon.Trim() = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += lCon.Total
                End If

            Next

        Catch objException As Exception

            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & objException.Message)

        End Try

    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' DEDU is reset and then sums every totalizing "D" concept, mirroring the PERC rule.
            mCONCEPTOS("DEDU").Total = 0
            For Each lCon As CLS_CONCEPTO In mCONCEPTOS
                If lCon.TipoConcepto.Trim() = "D" And lCon.Totaliza Then
                    mCONCEPTOS("DEDU").Total += lCon.Total
                End If
            Next

        Catch objException As Exception

            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & objException.Message)

        End Try

    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPer As CLS_PERIODO = mPERIODO
            ' The net is PERC minus DEDU as they stand now, so c_PERC_PERCEPCIONES_ and
            ' c_DEDU_DEDUCCIONES_ must run first in the same pass.
            Dim LP As Double = lcCONCEPTOS("PERC").Total
            Dim LD As Double = lcCONCEPTOS("DEDU").Total
            Dim lNeto As Double = LP - LD


            lcCONCEPTOS("CHEQ").Total = 0
            lcCONCEPTOS("TOTA").Total = 0
            lcCONCEPTOS("TARJ").Total = 0

            ' The payment type is matched after trimming and upper-casing. Any other value leaves
            ' TARJ, CHEQ and TOTA all at 0.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                lcCONCEPTOS("TARJ").Total = lNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                lcCONCEPTOS("CHEQ").Total = lNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                lcCONCEPTOS("TOTA").Total = lNeto
            End If


        Catch objException As Exception

            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & objException.Message)

        End Try

    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' These writes copy the worker's incapacity and absence day counts into the concepts
            ' that later formulas read.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Only CHEQ is cleared for TARJETA or CHEQUE, and only TOTA is cleared otherwise. TARJ
            ' is left untouched in both branches.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If


        Catch objException As Exception

            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & objException.Message)

        End Try

    End Function


    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Reglamento codes 80, 86 and 79 add the taxable part (Total minus Exento) to PGR1,
            ' PGR2 and PGR3. Any other code adds nothing, and these totals are not reset here.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch objException As Exception

            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & objException.Message)

        End Try

    End Sub

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try

            For Each lCoN As CLS_CONCEPTO In mCONCEPTOS
                ' Only "P" concepts still at zero are filled. A captured concept takes the first
                ' nonzero of Cap1, Cap2 and Cap3, so Cap1 0 with Cap2 100 gives 100.
                If lCoN.TipoConcepto.Trim().ToUpper() = "P" And lCoN.Total = 0 Then
                    If lCoN.Capturado Then
                        If lCoN.Cap1 <> 0 Then
                            lCoN.Total = lCoN.Cap1
                        ElseIf lCoN.Cap2 <> 0 Then
                            lCoN.Total = lCoN.Cap2
                        ElseIf lCoN.Cap3 <> 0 Then
                            lCoN.Total = lCoN.Cap3
                        Else
                            lCoN.Total = 0
                        End If
                    End If
                    lCoN.Exento = 0
                    ' Gravado equals Total only when ClaseCon is exactly "NORMAL", with no trim.
                    ' Zero-total concepts that were not captured still get Exento and Gravado
                    ' reset to 0.
                    lCoN.Gravado = IIf(lCoN.ClaseCon = "NORMAL", lCoN.Total, 0)
                End If
            Next

        Catch objException As Exception

            MessageBox.Show("fnAplicaPercepciones : " & objException.Message)

        End Try

    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try

            For Each lCoN As CLS_CONCEPTO In mCONCEPTOS
                ' Every "D" concept is processed whatever its current total. A captured value
                ' overrides the total, using the same Cap1, Cap2, Cap3 order as for percepciones.
                If lCoN.TipoConcepto.Trim().ToUpper() = "D" Then
                    If lCoN.Capturado Then
                        If lCoN.Cap1 <> 0 Then : lCoN.Total = lCoN.Cap1
                        ElseIf lCoN.Cap2 <> 0 Then : lCoN.Total = lCoN.Cap2
                        ElseIf lCoN.Cap3 <> 0 Then :  lCoN.Total = lCoN.Cap3
                        Else : lCoN.Total = 0
                        End If
                    Else
                        ' A concept that was not captured gets a balance-based amount only when
                        ' AplicaSaldos is set and the concept manages a balance. Otherwise its
                        ' Total is left as it was.
                        If AplicaSaldos Then
                            If lCoN.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(lCoN, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are never split into exempt and taxable parts, so both are
                    ' zeroed.
                    lCoN.Exento = 0
                    lCoN.Gravado = 0
                End If
            Next

        Catch objException As Exception

            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & objException.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Returns the most recent anniversary of the hire date relative to the machine clock
    ''' (Date.Now), not to any period date.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim AnioAniversario As Date
        Dim DiferenciaFechas As Integer
        Dim FechaTexto As String


        ' Obtiene fecha del ultimo aniversario.
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        Dim Año As String
        ' For a February 29 hire date, February 28 is used when the current year is not a leap
        ' year.
        If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year) Then
            Año = CStr(Dia - 1)
            FechaTexto = Año & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
        Else
            Año = CStr(Dia)
            FechaTexto = Año & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
        End If
        ' ParseExact with the invariant culture and a fixed "d/M/yyyy" pattern keeps the local
        ' date settings from swapping day and month.
        AnioAniversario = DateTime.ParseExact(FechaTexto, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' Verifica si el año actual el ultimo aniversario aun no ha sucedido, en caso
        ' de que no haya sucedido, el ultimo aniversario ha sido el del año pasado.
        DiferenciaFechas = DateDiff(DateInterval.Day, AnioAniversario, Date.Now)
        ' A positive day difference means this year's anniversary has already passed. If it falls
        ' later this year, last year's anniversary is built instead.
        If DiferenciaFechas > 0 Then
            Return AnioAniversario
        Else
            ' The February 29 adjustment is checked again against the previous year, which may
            ' differ in leap status from the current year.
            If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1) Then
                Año = CStr(Dia - 1)
                FechaTexto = Año & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
            Else
                Año = CStr(Dia)
                FechaTexto = Año & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
            End If
            AnioAniversario = DateTime.ParseExact(FechaTexto, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Return AnioAniversario
        End If

    End Function


End Class

End Namespace
