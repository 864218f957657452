' Computes one worker's day counts and payroll concept amounts for a period. Each result is
' written into the shared concept collection under a concept key, as Total, Cap1, Cap2, Exento or
' Gravado. Several methods read what the others wrote: DNOM reads DVAC.Cap1, SEPD and DVIG; DVIG
' reads DVAC.Cap1 and the absence totals; SEPD reads DNOM, DVIG and DAUS; 49 reads DNOM and DPEND.
' Results therefore depend on which methods already ran on the same collection. Window, switch and
' table inputs come from gPARAMS02 and the global vacation tables. Each method catches its own
' exceptions and shows them in a message box instead of passing them on.
Imports Microsoft.VisualBasic
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports Procnasa.DB.Saeh
Imports System.Data


Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

#Region "CONCEPTOS"

    'DVAC           DIAS DE VACACIONES
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DVAC. A captured value wins through Cap1. Otherwise Cap1 counts the V rows in
        ' gdtVACACIONES inside the cut window, and Cap2 counts every V row for the worker in
        ' gdtVACACIONESANTI. Total is their sum. The function assigns no return value, so the
        ' result exists only in the collection.
        Dim th As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                th = mCONCEPTOS
                Dim dfi As Date
                Dim dff As Date
                Dim Renglones As Integer = 0
                Dim Renglones2 As Integer = 0
                Dim mPer As CLS_PERIODO

                mPer = mPERIODO

                If th.Item("DVAC").Capturado Then
                    th.Item("DVAC").Total = th.Item("DVAC").Cap1
                Else
                    ' With TipoCorteVacaciones "A" the window is the period's cut dates; any other
                    ' value uses the period's own dates. DNOM and DVIG pick their window by the
                    ' same rule, so all three count the same days.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        dfi = mPer.FechaCorteInicial
                        dff = mPer.FechaCorteFinal
                    Else
                        dfi = mPer.FechaInicial
                        dff = mPer.FechaFinal
                    End If
                    ' A last movement inside the window moves the window start to that date.
                    ' Example: with a window of 01/03 to 07/03 and a last movement on 04/03, only
                    ' rows from 04/03 onward are counted. A movement outside the window leaves it
                    ' unchanged.
                    If .FechaUltimoMov >= dfi And .FechaUltimoMov <= dff Then dfi = .FechaUltimoMov
                    '********************************
                    'Vacaciones Anticipadas
                    If True Then
                        Dim foundRows() As Data.DataRow
                        ' The trimmed worker key and the dd/MM/yyyy dates are embedded as quoted
                        ' text, and only absence key V is matched.
                        Dim filtro As String = "(CLAVE_TRABAJADOR = '" & .Clave.Trim & _
                                "') and (fecha >= '" & Format(dfi, "dd/MM/yyyy") & _
                                "' and fecha <='" & Format(dff, "dd/MM/yyyy") & _
                                "') and (CLAVE_AUSENTISMO ='V')"
                        foundRows = gdtVACACIONES.Select(filtro)
                        Renglones = foundRows.Length
                        Dim foundRows1() As Data.DataRow
                        Dim filtro1 As String = "(CLAVE_TRABAJADOR = '" & .Clave.Trim & _
                                "') and (CLAVE_AUSENTISMO ='V')"
                        ' This count has no date bound. Every V row for the worker in the advance
                        ' table is included, whatever the period.
                        foundRows1 = gdtVACACIONESANTI.Select(filtro1)
                        Renglones2 = foundRows1.Length
                        th.Item("DVAC").Cap1 = Renglones
                        th.Item("DVAC").Cap2 = Renglones2
                        ' Example: 2 rows in the window and 1 advance row give Cap1 2, Cap2 1 and
                        ' Total 3. DNOM and DVIG subtract only Cap1, so advance days never reduce
                        ' them.
                        th.Item("DVAC").Total = Renglones + Renglones2
                    End If

                End If
            End With
        Catch er As Exception
            ' On failure, any values already written stay in the collection; nothing is rolled
            ' back.
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & er.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DNOM, the payroll days. The prior-period V rows in gdtVACACIONESPERANT inside the
    ''' window are counted first, even when DNOM is captured, where the count goes unused. A
    ''' captured DNOM sets both DNOM and DVIG from DNOM.Cap1.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' These two stay at zero in the PagoVigencia "SI" branch, because only the other branch
        ' assigns them.
        Dim DiasTrabajados As Double = 0
        Dim DiasNoTrabajados As Double = 0
        Dim DiasPagados As Double = 0
        With mTRABAJADOR
            Dim mPer As CLS_PERIODO
            mPer = mPERIODO

            Dim th As CLS_COLLECTION_CONCEPTOS
            th = mCONCEPTOS
            Dim dff As Date
            Dim dfi As Date
            Dim Renglones As Integer = 0
            Try
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    dfi = mPer.FechaCorteInicial
                    dff = mPer.FechaCorteFinal
                Else
                    dfi = mPer.FechaInicial
                    dff = mPer.FechaFinal
                End If
                If .FechaUltimoMov >= dfi And .FechaUltimoMov <= dff Then dfi = .FechaUltimoMov
                Dim foundRows() As Data.DataRow
                Dim filtro As String = "(CLAVE_TRABAJADOR = '" & .Clave.Trim & _
                        "') and (fecha >= '" & Format(dfi, "dd/MM/yyyy") & _
                        "' and fecha <='" & Format(dff, "dd/MM/yyyy") & _
                        "') and (CLAVE_AUSENTISMO ='V')"
                foundRows = gdtVACACIONESPERANT.Select(filtro)
                Renglones = foundRows.Length

                If th.Item("DNOM").Capturado Then
                    th.Item("DNOM").Total = th.Item("DNOM").Cap1
                    th.Item("DVIG").Total = th.Item("DNOM").Cap1
                Else
                    ' In this branch the subtraction of the two zero locals does nothing. Example:
                    ' 7 worker days, DVAC.Cap1 1, SEPD 1 and 1 prior row give 7-1=6, then 6+1=7,
                    ' then 7-1=6.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        th.Item("DNOM").Total = .DiasTrabajados - th.Item("DVAC").Cap1
                        DiasPagados = th.Item("DNOM").Total
                        th.Item("DNOM").Total = DiasPagados - (DiasNoTrabajados + DiasTrabajados) + th.Item("SEPD").Total
                        th.Item("DNOM").Total -= Renglones
                    Else
                        ' For a category starting with "S" and DVIG above 6, the base is 6 plus
                        ' SEPD. Otherwise it is the worker's days plus SEPD.
                        If Mid(mPer.Categoria, 1, 1) = "S" And th.Item("DVIG").Total > 6 Then
                            DiasPagados = 6 + th.Item("SEPD").Total
                        Else
                            DiasPagados = .DiasTrabajados + th.Item("SEPD").Total
                        End If
                        ' DiasTrabajados is reused here for vacation plus C days to subtract.
                        ' Example: 7 worker days, SEPD 0, DVAC.Cap1 1 and DIASC 0 give DNOM 6.
                        DiasTrabajados = th.Item("DVAC").Cap1 + th.Item("DIASC").Total
                        DiasNoTrabajados = th.Item("DIASF").Total + th.Item("DINCAP").Total + th.Item("DIASM").Total + th.Item("DIAST").Total + th.Item("DIASO").Total + th.Item("DIASP").Total + th.Item("DIASR").Total + th.Item("DIASS").Total
                        th.Item("DNOM").Total = DiasPagados - DiasTrabajados

                        ' Clamped to at most 6 for "S" categories, then to at least 0, before the
                        ' absences are mirrored.
                        If Mid(mPer.Categoria, 1, 1) = "S" And th.Item("DNOM").Total > 6 Then th.Item("DNOM").Total = 6
                        If th.Item("DNOM").Total < 0 Then th.Item("DNOM").Total = 0
                        ' Each absence Total is copied into its Cap1. DAUS and DINCAP later treat
                        ' a nonzero Cap1 as captured, so a rerun of those methods keeps these
                        ' values.
                        th.Item("DIASF").Cap1 = th.Item("DIASF").Total
                        th.Item("DINCAP").Cap1 = th.Item("DINCAP").Total
                        th.Item("DIASM").Cap1 = th.Item("DIASM").Total
                        th.Item("DIAST").Cap1 = th.Item("DIAST").Total
                        th.Item("DIASO").Cap1 = th.Item("DIASO").Total
                        th.Item("DIASP").Cap1 = th.Item("DIASP").Total
                        th.Item("DIASR").Cap1 = th.Item("DIASR").Total
                        th.Item("DIASS").Cap1 = th.Item("DIASS").Total
                        ' DAUS counts F, O, P, R, S and J days but not DINCAP, M or T. DIASJ.Cap1
                        ' is not refreshed above, so it adds whatever DIASJ.Cap1 already held.
                        th.Item("DAUS").Cap1 = th.Item("DIASF").Cap1 + th.Item("DIASO").Cap1 + th.Item("DIASP").Cap1 + th.Item("DIASR").Cap1 + th.Item("DIASS").Cap1 + th.Item("DIASJ").Cap1
                        th.Item("DAUS").Total = th.Item("DIASF").Total + th.Item("DIASO").Total + th.Item("DIASP").Total + th.Item("DIASR").Total + th.Item("DIASS").Total + th.Item("DIASJ").Total

                        ' Acts only on exactly "NO". A captured DVIG overrides DNOM; otherwise
                        ' DVIG takes DNOM's value before the prior-period rows are subtracted.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If th.Item("DVIG").Capturado Then
                                th.Item("DNOM").Total = th.Item("DVIG").Total
                            Else
                                th.Item("DVIG").Total = th.Item("DNOM").Total
                            End If
                        End If
                        ' The subtraction comes after the DVIG sync, so DVIG keeps the higher
                        ' figure. Example: DNOM 6 with 1 row leaves DVIG 6 and DNOM 5.
                        th.Item("DNOM").Total = th.Item("DNOM").Total - Renglones
                    End If
                    ' Applies to both branches, so an uncaptured DNOM is never negative.
                    If th.Item("DNOM").Total < 0 Then th.Item("DNOM").Total = 0
                End If
            Catch ex As Exception
                MessageBox.Show("c_DNOM_DiasDeNomina(" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

#End Region

#Region "CONCEPTOS"
    ''' <summary>
    ''' Sums every P-type concept listed in ConceptosPrevisionSocial into concept 49. EX49 then gets
    ''' that sum capped at a ceiling of daily UMA times paid days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mPer As CLS_PERIODO
                mPer = mPERIODO

                Dim DiasPagados As Integer
                Dim ConceptoLeyenda As String
                Dim MONTO_EXENTO, ConceptoTotal, TopePrevision As Double
                Dim th As CLS_COLLECTION_CONCEPTOS
                th = mCONCEPTOS
                ''''''''''''''''''''''''''''''''''''''''''''''''''
                'CALCULA EL TOPE DE PREVISION SOCIAL (EXENTO)...
                ''''''''''''''''''''''''''''''''''''''''''''''''''

                DiasPagados = th.Item("DNOM").Total + th.Item("DPEND").Total
                ' DiasPagados is an Integer, so the Double sum of DNOM and DPEND is rounded on
                ' assignment. Example: UMA_Diario 100.5 with 7 paid days gives 703.5, truncated
                ' below to 703.
                MONTO_EXENTO = gPARAMS02.UMA_Diario
                TopePrevision = MONTO_EXENTO * DiasPagados
                ' The product is converted to Decimal, its fraction is dropped toward zero, and it
                ' is stored back as a Double.
                TopePrevision = Decimal.Truncate(TopePrevision)

                ' 49.Total is not cleared here, so the sum builds on whatever 49.Total held on
                ' entry. If 49 is itself listed as a P concept, it is visited as well.
                For Each cto As CLS_CONCEPTO In mCONCEPTOS
                    ' The trailing comma stops partial matches. Example: the list "45, 49A"
                    ' becomes ",45,49A,"; key 45 finds ",45," but key 4 finds no ",4,".
                    ConceptoLeyenda = cto.Clave.Trim & ","
                    ' A key matches when it appears as a whole comma-separated entry in the
                    ' parameter list (blanks removed and a comma at both ends, so the last key
                    ' needs no trailing comma). Only perception concepts of type P are summed.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & ConceptoLeyenda) > 0 And cto.TipoConcepto.Trim() = "P" Then
                        th.Item("49").Total += cto.Total
                    End If
                Next

                ' The exempt total adds the exempt part of concept 45 on top of the social-welfare
                ' sum, capped at the ceiling.
                th.Item("EX49").Total = Min(th.Item("49").Total, TopePrevision) + th.Item("45").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alternative filler for DVAC that uses the worker's DiasVacaciones instead of the vacation
    ''' tables.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim th As CLS_COLLECTION_CONCEPTOS
        Dim dias As Integer = 0
        Try
            With mTRABAJADOR
                Dim mPer As CLS_PERIODO
                mPer = mPERIODO

                th = mCONCEPTOS

                ' A captured zero leaves DVAC.Total as it was, and so does an uncaptured count of
                ' zero or less, so a stale Total can survive.
                If th.Item("DVAC").Capturado Then
                    If th.Item("DVAC").Cap1 <> 0 Then
                        th.Item("DVAC").Total = th.Item("DVAC").Cap1
                    End If

                Else
                    dias = .DiasVacaciones
                    If dias > 0 Then th.Item("DVAC").Total = dias

                End If
            End With
        Catch er As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & er.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG, the validity days. A captured DVIG takes Cap1. Otherwise it starts from the
    ''' worker's days, removes vacation and other days, applies the category caps and absences, and
    ''' then removes prior-period vacation rows.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasRestar As Double = 0
        Dim DiasRestar1 As Double = 0
        With mTRABAJADOR

            Dim mPer As CLS_PERIODO
            mPer = mPERIODO

            Dim th As CLS_COLLECTION_CONCEPTOS
            th = mCONCEPTOS

            Try
                If th.Item("DVIG").Capturado Then
                    th.Item("DVIG").Total = th.Item("DVIG").Cap1
                Else
                    ' Unlike DNOM, this also subtracts DIASX and DPXP days.
                    DiasRestar = th.Item("DVAC").Cap1 + th.Item("DIASC").Total + th.Item("DIASX").Total + th.Item("DPXP").Total
                    ' Sums the eight absence kinds that PagoVigencia "NO" subtracts below.
                    DiasRestar1 = th.Item("DIASF").Total + th.Item("DINCAP").Total + th.Item("DIASM").Total + th.Item("DIAST").Total + th.Item("DIASO").Total + th.Item("DIASP").Total + th.Item("DIASR").Total + th.Item("DIASS").Total
                    ' Validity days start from the worker's days and drop vacation, C, X and DPXP
                    ' days. Example: 7 days with 1 vacation day give 6, 2 absence days leave 4,
                    ' and one prior-period vacation row in the window leaves 3.
                    th.Item("DVIG").Total = .DiasTrabajados - DiasRestar
                    ' The cap sits before the absence step, so an "S" worker with 7 days and no
                    ' deductions starts from 6.
                    If Mid(mPer.Categoria.Trim(), 1, 1) = "S" And th.Item("DVIG").Total > 6 Then th.Item("DVIG").Total = 6
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With six or more absence days, an "S" category sets DVIG to 6, not to
                        ' zero. A "Q" category with fifteen or more sets it to 15. Example: "S"
                        ' with 6 absence days gives 6, but with 2 absence days and a start of 6 it
                        ' gives 4.
                        If Mid(mPer.Categoria.Trim(), 1, 1) = "S" And DiasRestar1 >= 6 Then
                            th.Item("DVIG").Total = 6
                        ElseIf Mid(mPer.Categoria.Trim(), 1, 1) = "Q" And DiasRestar1 >= 15 Then
                            th.Item("DVIG").Total = 15
                        Else
                            th.Item("DVIG").Total -= DiasRestar1
                        End If
                    End If
                    Dim foundRows() As Data.DataRow
                    Dim renglones As Integer = 0
                    Dim dfi As Date
                    Dim dff As Date
                    ' Same window rule as DVAC and DNOM, including the move of the start to the
                    ' last movement.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        dfi = mPer.FechaCorteInicial
                        dff = mPer.FechaCorteFinal
                    Else
                        dfi = mPer.FechaInicial
                        dff = mPer.FechaFinal
                    End If
                    If .FechaUltimoMov >= dfi And .FechaUltimoMov <= dff Then dfi = .FechaUltimoMov
                    Dim filtro As String = "(CLAVE_TRABAJADOR = '" & .Clave.Trim & _
                            "') and (fecha >= '" & Format(dfi, "dd/MM/yyyy") & _
                            "' and fecha <='" & Format(dff, "dd/MM/yyyy") & _
                            "') and (CLAVE_AUSENTISMO ='V')"
                    ' Uses the same prior-period table and filter as DNOM, so the two subtract the
                    ' same row count.
                    foundRows = gdtVACACIONESPERANT.Select(filtro)
                    renglones = foundRows.Length
                    ' Prior-period vacation rows falling inside the cut window are subtracted after
                    ' the absences, and the result is never allowed below zero.
                    th.Item("DVIG").Total -= renglones
                    If th.Item("DVIG").Total < 0 Then th.Item("DVIG").Total = 0
                End If
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Always leaves SEPD Total and Cap1 at 0. When PagoVigencia is "NO" and DAUS is below 7, it
    ''' also turns each absence count into an amount concept: F, J, M, T, O, P, R and S become
    ''' negative 02A to 02H, while C and X become positive 02I and 02J.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mPer As CLS_PERIODO
                mPer = mPERIODO

                Dim th As CLS_COLLECTION_CONCEPTOS
                th = mCONCEPTOS
                ' Per-day factor for every absence kind except O. Example: 2 F days give 2.32 day
                ' units; at a SueldoDiario of 300, 02A becomes -696.
                Dim UnDiaT As Double = 1.16

                ' SEPD is zeroed before the guard, so a later DNOM adds nothing for it whatever
                ' branch runs.
                th.Item("SEPD").Total = 0
                Dim SeptimoDiario As Object
                Dim DI As Double
                If gPARAMS02.PagoVigencia = "NO" Then
                    SeptimoDiario = th.Item("DNOM").Total / 6
                Else
                    SeptimoDiario = th.Item("DVIG").Total / 6
                End If

                th.Item("SEPD").Cap1 = 0
                th.Item("SEPD").Total = 0
                ' DAUS.Total must already be set, by DAUS or by DNOM, for this guard to mean
                ' anything.
                If gPARAMS02.PagoVigencia = "NO" And th.Item("DAUS").Total < 7 Then
                    If th.Item("DIASF").Total >= 1 Then
                        DI = th.Item("DIASF").Total * UnDiaT
                        ' The factored days go through CLS_TRABAJADORc.TruncaDecimalesDos with 2
                        ' before being multiplied by the daily wage.
                        DI = CLS_TRABAJADORc.TruncaDecimalesDos(DI, 2)
                        th.Item("02A").Cap1 = th.Item("DIASF").Total
                        ' Deductions carry a negative sign, and the same value is stored as
                        ' Gravado with Exento 0. Cap1 keeps the raw day count.
                        th.Item("02A").Total = DI * mTRABAJADOR.SueldoDiario * -1
                        th.Item("02A").Exento = 0
                        th.Item("02A").Gravado = DI * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If th.Item("DIASJ").Total >= 1 Then
                        DI = th.Item("DIASJ").Total * UnDiaT
                        DI = CLS_TRABAJADORc.TruncaDecimalesDos(DI, 2)
                        th.Item("02L").Cap1 = th.Item("DIASJ").Total
                        th.Item("02L").Total = DI * mTRABAJADOR.SueldoDiario * -1
                        th.Item("02L").Exento = 0
                        th.Item("02L").Gravado = DI * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If th.Item("DIASM").Total >= 1 Then
                        DI = th.Item("DIASM").Total * UnDiaT
                        DI = CLS_TRABAJADORc.TruncaDecimalesDos(DI, 2)
                        th.Item("02C").Cap1 = th.Item("DIASM").Total
                        th.Item("02C").Total = DI * mTRABAJADOR.SueldoDiario * -1
                        th.Item("02C").Exento = 0
                        th.Item("02C").Gravado = DI * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If th.Item("DIAST").Total >= 1 Then
                        DI = th.Item("DIAST").Total * UnDiaT
                        DI = CLS_TRABAJADORc.TruncaDecimalesDos(DI, 2)
                        th.Item("02D").Cap1 = th.Item("DIAST").Total
                        th.Item("02D").Total = DI * mTRABAJADOR.SueldoDiario * -1
                        th.Item("02D").Exento = 0
                        th.Item("02D").Gravado = DI * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If th.Item("DIASO").Total >= 1 Then
                        ' O days skip the 1.16 factor. Example: 2 O days at a SueldoDiario of 300
                        ' give 02E -600, while 2 F days give -696.
                        DI = th.Item("DIASO").Total
                        th.Item("02E").Cap1 = th.Item("DIASO").Total
                        th.Item("02E").Total = DI * mTRABAJADOR.SueldoDiario * -1
                        th.Item("02E").Exento = 0
                        th.Item("02E").Gravado = DI * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If th.Item("DIASP").Total >= 1 Then
                        DI = th.Item("DIASP").Total * UnDiaT
                        DI = CLS_TRABAJADORc.TruncaDecimalesDos(DI, 2)
                        th.Item("02F").Cap1 = th.Item("DIASP").Total
                        th.Item("02F").Total = DI * mTRABAJADOR.SueldoDiario * -1
                        th.Item("02F").Exento = 0
                        th.Item("02F").Gravado = DI * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If th.Item("DIASR").Total >= 1 Then
                        DI = th.Item("DIASR").Total * UnDiaT
                        DI = CLS_TRABAJADORc.TruncaDecimalesDos(DI, 2)
                        th.Item("02G").Cap1 = th.Item("DIASR").Total
                        th.Item("02G").Total = DI * mTRABAJADOR.SueldoDiario * -1
                        th.Item("02G").Exento = 0
                        th.Item("02G").Gravado = DI * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If th.Item("DIASS").Total >= 1 Then
                        DI = th.Item("DIASS").Total * UnDiaT
                        DI = CLS_TRABAJADORc.TruncaDecimalesDos(DI, 2)
                        th.Item("02H").Cap1 = th.Item("DIASS").Total
                        th.Item("02H").Total = DI * mTRABAJADOR.SueldoDiario * -1
                        th.Item("02H").Exento = 0
                        th.Item("02H").Gravado = DI * mTRABAJADOR.SueldoDiario * -1
                    End If

                    ' C and X days are paid positively, still with the 1.16 factor.
                    If th.Item("DIASC").Total >= 1 Then
                        DI = th.Item("DIASC").Total * UnDiaT
                        DI = CLS_TRABAJADORc.TruncaDecimalesDos(DI, 2)
                        th.Item("02I").Cap1 = th.Item("DIASC").Total
                        th.Item("02I").Total = DI * mTRABAJADOR.SueldoDiario
                        th.Item("02I").Exento = 0
                        th.Item("02I").Gravado = DI * mTRABAJADOR.SueldoDiario
                    End If

                    If th.Item("DIASX").Total >= 1 Then
                        DI = th.Item("DIASX").Total * UnDiaT
                        DI = CLS_TRABAJADORc.TruncaDecimalesDos(DI, 2)
                        th.Item("02J").Cap1 = th.Item("DIASX").Total
                        th.Item("02J").Total = DI * mTRABAJADOR.SueldoDiario
                        th.Item("02J").Exento = 0
                        th.Item("02J").Gravado = DI * mTRABAJADOR.SueldoDiario
                    End If

                    ' The inner test repeats the outer guard, and DAUS is unchanged in between, so
                    ' the test always passes when reached. The new DAUS includes DINCAP, M and T,
                    ' unlike the DAUS sum DNOM writes.
                    If gPARAMS02.PagoVigencia = "NO" And th.Item("DAUS").Total < 7 Then th.Item("DAUS").Total = th.Item("DIASF").Total + th.Item("DINCAP").Total + th.Item("DIASM").Total + th.Item("DIAST").Total + th.Item("DIASO").Total + th.Item("DIASP").Total + th.Item("DIASR").Total + th.Item("DIASS").Total + th.Item("DIASJ").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DAUS or a nonzero DAUS.Cap1 wins; otherwise the worker's DiasAusentismo is used.
    ''' After DNOM has written DAUS.Cap1, a rerun keeps that sum.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim th As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                th = mCONCEPTOS
                If th.Item("DAUS").Cap1 <> 0 Or th.Item("DAUS").Capturado Then
                    th.Item("DAUS").Total = th.Item("DAUS").Cap1
                Else
                    th.Item("DAUS").Total = .DiasAusentismo
                End If
            End With
        Catch er As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & er.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's PE absences within the period's own dates, not the cut window.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                ' The inner With binds to the period, so .FechaInicial and .FechaFinal below are
                ' the period's dates.
                With mPERIODO
                    Dim th As CLS_COLLECTION_CONCEPTOS
                    th = mCONCEPTOS

                    ' Debug.WriteLine emits only in builds that define DEBUG.
                    System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & _
                                    "   FechaFinal : " & .FechaFinal)

                    Dim dt As DataTable = mTRABAJADOR.GetAusentismos

                    Dim total As Integer

                    ' With no absence table, total stays 0 and DPE is set to 0.
                    If Not dt Is Nothing Then
                        ' Uses #MM/dd/yyyy# date literals, which DataTable.Select reads
                        ' culture-independently, unlike the quoted dd/MM/yyyy text used for the
                        ' vacation tables.
                        Dim Expression As String = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & _
                                            "#) AND (fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & _
                                            "#) AND (tipo_ausentismo IN ('PE'))"

                        Dim foundRows() As DataRow
                        foundRows = dt.Select(Expression)

                        total = foundRows.Length

                    End If

                    System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & _
                                     "   FechaFinal : " & .FechaFinal & _
                                     "  total: " & total)

                    th.Item("DPE").Total = total
                End With
            End With
        Catch er As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & er.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites DDESC with the worker's rest days every time; there is no capture check.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim th As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                th = mCONCEPTOS
                th.Item("DDESC").Total = .DiasDescanso
            End With
        Catch er As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & er.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as DAUS: a captured or nonzero Cap1 wins. Because DNOM copies the DINCAP Total
    ''' into Cap1, a rerun after DNOM keeps that value.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim th As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                th = mCONCEPTOS
                If th.Item("DINCAP").Cap1 <> 0 Or th.Item("DINCAP").Capturado Then
                    th.Item("DINCAP").Total = th.Item("DINCAP").Cap1
                Else
                    th.Item("DINCAP").Total = .DiasIncapacidad
                End If
            End With
        Catch er As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & er.Message)
        End Try
    End Function
#End Region

End Class
