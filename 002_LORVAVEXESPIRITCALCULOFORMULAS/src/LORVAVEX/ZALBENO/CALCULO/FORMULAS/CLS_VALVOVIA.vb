' Computes concept amounts for one worker inside a shared, keyed concept collection, and each
' method fills Total, Exento and Gravado of one concept. A captured concept prices Cap1 as days at
' SueldoDiario; otherwise it uses Cap2, or for most concepts Cap3, as a ready amount. An
' uncaptured concept takes its days from a companion concept and copies them into Cap1. Companion
' concepts such as DNOM, SEPD and DIASF are both read and written, so the methods pass data
' through the collection and their call order matters. Keys ending in R get parallel _R methods,
' and gPARAMS02.PagoVigencia picks which companion supplies the days.
Option Strict Off
Option Explicit On


Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_VALVOVIA : Implements I_FORMULARIO

    Private OPERACION As String

#Region "CONCEPTOS"

    ''' <summary>
    ''' Fills concept 01 from captured input or from the period's day counts, then adds its Total to
    ''' PGR1. The addition is unconditional, so PGR1 must already hold its intended starting value.
    ''' Calling this method a second time in one calculation adds the same Total again.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim mSUELDO As Integer
            Dim SUELDO_ANTERIOR As Double
            Dim SUELDO_ACTUAL As Double

            ' Captured values are tried in order, Cap1 then Cap2, and zero means "not given". If
            ' both are zero the Total is zero.
            With gCONCEPTOS("01")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        ' Here Cap1 holds days. It overwrites DNOM's Total instead of adding to
                        ' it, so days that p_02_SeptimoDia added to DNOM earlier are replaced if
                        ' that method ran first.
                        gCONCEPTOS("DNOM").Total = .Cap1

                        ' Example: 15 captured days at a SueldoDiario of 300 give a Total of 4500.
                        .Total = gTRABAJADOR.SueldoDiario * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 is taken as a finished amount and is not multiplied by the daily
                        ' figure.
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' Any PagoVigencia value other than exactly "NO" takes the DVIG branch. The
                    ' chosen day count is stored in Cap1, so the Total below and any later reader
                    ' of Cap1 see the days that were used.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        gCONCEPTOS("01").Cap1 = gCONCEPTOS("DNOM").Total
                    Else
                        gCONCEPTOS("01").Cap1 = gCONCEPTOS("DVIG").Total
                    End If

                    ' When MovimientoEnPeriodoActual reports a change between the period's
                    ' FechaInicial and FechaFinal, the days are split between the current and the
                    ' previous daily figure, and Cap1 is not used for the Total.
                    If gTRABAJADOR.MovimientoEnPeriodoActual(gTRABAJADOR, gPERIODO.FechaInicial, gPERIODO.FechaFinal) = True Then
                        mSUELDO = 0

                        ' Example: SueldoDiario 300, DiasMovimiento 3, SalarioAnterior 250 and a
                        ' DVIG Total of 7 give 900 + 250 × 4 = 1900. This split always reads DVIG,
                        ' whatever PagoVigencia chose for Cap1.
                        SUELDO_ACTUAL = gTRABAJADOR.SueldoDiario * gTRABAJADOR.DiasMovimiento
                        SUELDO_ANTERIOR = gTRABAJADOR.SalarioAnterior * (gCONCEPTOS("DVIG").Total - gTRABAJADOR.DiasMovimiento)


                        .Total = SUELDO_ACTUAL + SUELDO_ANTERIOR
                    Else
                        .Total = gTRABAJADOR.SueldoDiario * gCONCEPTOS("01").Cap1
                    End If
                End If

                ' No part of this concept is exempt, so Gravado always equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento

                ' PGR1 collects totals from several methods; p_01A_AsimiladoSalario adds to it in
                ' the same way.
                gCONCEPTOS("PGR1").Total = gCONCEPTOS("PGR1").Total + .Total

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_01_Sueldo over the keys 01R, DNOMR and DVIGR. It has no split for a change within
    ''' the period, and it never adds to PGR1.
    ''' </summary>
    Public Function p_01_R_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim mSUELDO As Integer
            Dim SUELDO_ANTERIOR As Double
            Dim SUELDO_ACTUAL As Double

            With gCONCEPTOS("01R")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        ' This assigns rather than adds, so DNOMR ends up equal to these captured
                        ' days.
                        gCONCEPTOS("DNOMR").Total = .Cap1

                        .Total = gTRABAJADOR.SueldoDiario * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' Any value other than exactly "NO" takes the DVIGR Total as the day count.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        gCONCEPTOS("01R").Cap1 = gCONCEPTOS("DNOMR").Total
                    Else
                        gCONCEPTOS("01R").Cap1 = gCONCEPTOS("DVIGR").Total
                    End If
                    ' Example: a DVIGR Total of 7 with SueldoDiario 300 gives 2100.
                    .Total = gTRABAJADOR.SueldoDiario * gCONCEPTOS("01R").Cap1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_01_R_Sueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 01A as SueldoDiario times the DVIG days plus the Cap1 of concept 50, then
    ''' adds the result to PGR1 just as p_01_Sueldo does.
    ''' </summary>
    Public Function p_01A_AsimiladoSalario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            ' Read once before the With block, so this is concept 50's Cap1 at entry. Concept 50
            ' must already hold its value when this method runs.
            Dim CAP As Double = gCONCEPTOS("50").Cap1

            With gCONCEPTOS("01A")
                If .Capturado = True Then
                    ' When captured, Cap1 is the final amount itself, not a day count, and concept
                    ' 50 is not used.
                    .Total = .Cap1
                Else
                    .Cap1 = gCONCEPTOS("DVIG").Total
                    ' Example: 7 days at 300 plus a concept-50 Cap1 of 500 give 2600.
                    .Total = gTRABAJADOR.SueldoDiario * .Cap1 + CAP
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

                ' If both this method and p_01_Sueldo run once, PGR1 grows by the sum of the 01
                ' and 01A totals.
                gCONCEPTOS("PGR1").Total = gCONCEPTOS("PGR1").Total + .Total

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_01A_AsimiladoSalario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R counterpart of p_01A_AsimiladoSalario over 01AR, 50R and DVIGR; it does not touch PGR1.
    ''' </summary>
    Public Function p_01A_R_AsimiladoSalario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            ' As in the non-R version, this value is taken at entry, so 50R must be set
            ' beforehand.
            Dim CAP As Double = gCONCEPTOS("50R").Cap1

            With gCONCEPTOS("01AR")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    .Cap1 = gCONCEPTOS("DVIGR").Total
                    .Total = gTRABAJADOR.SueldoDiario * .Cap1 + CAP
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_01A_R_AsimiladoSalario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02 from days priced at SueldoDiario. When days are captured, it also
    ''' updates DNOM and SEPD so they match.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02")
                If .Capturado = True Then
                    ' The first nonzero value wins: Cap1 (days), then Cap2, then Cap3 (amounts).
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        ' DNOM is increased by these days while SEPD is overwritten, so running
                        ' this branch twice in one calculation counts the days twice in DNOM.
                        ' Example: a DNOM of 12 plus a Cap1 of 2 gives 14.
                        mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Total + .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' With PagoVigencia "NO" the days come from SEPD's Cap1, otherwise from SEPD's
                    ' Total. SEPD must therefore be filled before this runs.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' Example: 1 day at 300 gives 300; a zero SEPD value gives a zero Total.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' No part is exempt, so Gravado equals Total.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R counterpart of p_02_SeptimoDia, working on 02R, DNOMR and SEPDR.
    ''' </summary>
    Public Function p_02_R_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02R")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        ' This adds to DNOMR, while p_01_R_Sueldo assigns it. The order of the two
                        ' decides whether these days survive in DNOMR.
                        mCONCEPTOS("DNOMR").Total = mCONCEPTOS("DNOMR").Total + .Cap1
                        mCONCEPTOS("SEPDR").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Same choice as in the non-R version: "NO" reads SEPDR's Cap1, and any other
                    ' value reads its Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPDR").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPDR").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS("02R").Exento = 0
                mCONCEPTOS("02R").Gravado = mCONCEPTOS("02R").Total - mCONCEPTOS("02R").Exento

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02_R_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Produces a negative amount for concept 02A from a day count kept in DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02A")
                If .Capturado = True Then
                    ' Captured days are also copied into DIASF, so the day count and the concept
                    ' agree afterwards.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Example: 2 days at 300 give -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are stored as entered, with no change of sign, so a
                        ' positive entry yields a positive Total.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, the days come from DIASF's Total and are copied into Cap1;
                    ' a zero DIASF gives a zero Total.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' R counterpart of p_02A_FaltaInjust over 02AR and DIASFR, with the same negative sign on
    ''' day-based totals.
    ''' </summary>
    Public Function p_02A_R_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02AR")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASFR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DIASFR is only read here; this method writes it only in the captured Cap1
                    ' branch.
                    .Cap1 = mCONCEPTOS("DIASFR").Total
                    .Total = mCONCEPTOS("DIASFR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02A_R_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negative, day-based pattern as p_02A_FaltaInjust, with DINCAP as the day count for
    ''' concept 02B.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        ' Example: 3 days at 250 give -750, and DINCAP is set to 3.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' R counterpart of p_02B_IncapEG over 02BR and DINCAPR.
    ''' </summary>
    Public Function p_02B_R_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02BR")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAPR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAPR").Total
                    .Total = mCONCEPTOS("DINCAPR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02B_R_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negative pattern for concept 02C, with DIASM as its day count.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DIASM is read as it stands; this method writes it only in the captured Cap1
                    ' branch.
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' R counterpart of p_02C_IncapMaternidad over 02CR and DIASMR.
    ''' </summary>
    Public Function p_02C_R_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02CR")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASMR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASMR").Total
                    .Total = mCONCEPTOS("DIASMR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02C_R_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negative pattern for concept 02D, with DIAST as its day count.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        ' Example: 5 days at 200 give -1000, and DIAST becomes 5.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' R counterpart of p_02D_IncapRT over 02DR and DIASTR.
    ''' </summary>
    Public Function p_02D_R_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02DR")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASTR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASTR").Total
                    .Total = mCONCEPTOS("DIASTR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02D_R_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negative pattern for concept 02E, with DIASO as its day count.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    ' With zero days in DIASO the Total is zero, and so is Gravado.
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R counterpart of p_02E_PermisoSolidario over 02ER and DIASOR.
    ''' </summary>
    Public Function p_02E_R_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02ER")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASOR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASOR").Total
                    .Total = mCONCEPTOS("DIASOR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02E_R_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negative pattern for concept 02F, with DIASP as its day count.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        ' Example: 4 days at 200 give -800, and DIASP is set to 4.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, the DIASP Total is copied into Cap1 and priced with the
                    ' same negative sign.
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
