' Computes one worker's payroll day counts and employer provisions, each function reading and
' writing the Total and Cap1 of named concepts in the shared concept collection passed with the
' worker and period. Each day-count function first honours a captured concept by copying Cap1 into
' Total; otherwise it counts rows in global absence or vacation tables filtered by worker key and
' dates, or combines other concepts under gPARAMS02 settings. Results feed each other, so call
' order matters: DVAC before DVIG and DNOM, and DAUS (written by DNOM or SEPD) before the IMSS and
' INFONAVIT provisions. SEPD reads DNOM or DVIG, while the normal DNOM branch reads SEPD, so
' whichever runs first sees the other's earlier Total. No function returns a value; an exception
' is shown in a message box with the function name and then swallowed.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Math

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO

#Region "FUNCIONES PERSONALIZADAS"
    'SE ACTUALIZARAN LOS DIAS DE DESCANSO XVACACIONES
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rest days tied to vacations (DIASX). A captured value wins. Otherwise the count
        ' is computed only when PagoVigencia is "NO"; for any other setting the existing DIASX
        ' Total is left untouched.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim kLFil As DataRow()
                        Dim mVal As Integer = 0
                        Dim mFiltro As String = ""
                        Dim dINI As Date
                        Dim dFIN As Date

                        If mCONCEPTOS.Item("DIASX").Capturado Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Cut-off type "A" counts over the period's cut-off dates, and any
                                ' other value uses the period's own start and end. Because the
                                ' innermost With is mPERIODO, the dotted dates are the period's.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dINI = .FechaCorteInicial
                                    dFIN = .FechaCorteFinal
                                Else
                                    dINI = .FechaInicial
                                    dFIN = .FechaFinal
                                End If

                                ' A last-movement date inside the range moves the range start up
                                ' to that date, so earlier days are not counted; e.g. a range
                                ' 01/05–15/05 with a movement on 08/05 becomes 08/05–15/05.
                                If mTRABAJADOR.FechaUltimoMov >= dINI And mTRABAJADOR.FechaUltimoMov <= dFIN Then
                                    dINI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Dates go into the filter as dd/MM/yyyy text, the worker key is
                                ' trimmed, and only rows of tipo 'X' match.
                                mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dINI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFIN, "dd/MM/yyyy") & "') and (tipo ='X')"
                                kLFil = gdtAUSENTISMOSc.Select(mFiltro)
                                ' Each matching absence row counts as one day, so the result is a
                                ' row count, not a sum of any field; no matching rows gives 0.
                                mVal = kLFil.Length
                                mCONCEPTOS.Item("DIASX").Total = mVal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is reported and swallowed, so the caller carries on with DIASX as it stood
            ' before the failure.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    'ESTA FUNCION SE ACTUALIZARA DE FORMA DINAMICA PARA CADA TIPO DE VACACIONES
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts vacation days (DVAC) from the vacations table, with the same capture override and
        ' range rules as DIASX but driven by TipoCorteVacaciones and computed whatever
        ' PagoVigencia is. DVIG and DNOM both subtract this Total, so it must run before them.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim kLFil As DataRow()
                        Dim mVal As Integer = 0
                        Dim mFiltro As String = ""
                        Dim dINI As Date
                        Dim dFIN As Date

                        If mCONCEPTOS.Item("DVAC").Capturado Then
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                        Else
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                dINI = .FechaCorteInicial
                                dFIN = .FechaCorteFinal
                            Else
                                dINI = .FechaInicial
                                dFIN = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= dINI And mTRABAJADOR.FechaUltimoMov <= dFIN Then
                                dINI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Only rows with CLAVE_AUSENTISMO 'V' for the trimmed worker key
                            ' inside the range match, and their count becomes DVAC.
                            mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFIN, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            kLFil = gdtVACACIONES.Select(mFiltro)
                            mVal = kLFil.Length
                            mCONCEPTOS.Item("DVAC").Total = mVal
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    'ESTA FUNCION SE ACTUALIZARA DE FORMA DINAMICA PARA CADA TIPO DE VACACIONES
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts advance vacation days (DVAA), which SEPVA later divides by 6; a captured DVAA
        ' keeps its Cap1.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim kLFil As DataRow()
                        Dim mVal As Integer = 0
                        Dim mFiltro As String = ""
                        Dim dINI As Date
                        Dim dFIN As Date

                        If mCONCEPTOS.Item("DVAA").Capturado Then
                            mCONCEPTOS.Item("DVAA").Total = mCONCEPTOS.Item("DVAA").Cap1
                        Else
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                dINI = .FechaCorteInicial
                                dFIN = .FechaCorteFinal
                            Else
                                dINI = .FechaInicial
                                dFIN = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= dINI And mTRABAJADOR.FechaUltimoMov <= dFIN Then
                                dINI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The filter holds only the worker key and absence key 'V', so every
                            ' matching row of the advance-vacation table counts, whatever its
                            ' date.
                            mFiltro = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"

                            kLFil = gdtVACACIONESANTI.Select(mFiltro)
                            mVal = kLFil.Length
                            ' Cap1 is overwritten along with Total, so both carry the computed
                            ' count afterwards.
                            mCONCEPTOS.Item("DVAA").Cap1 = mVal
                            mCONCEPTOS.Item("DVAA").Total = mVal

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    'SE ACTUALIZARAN LOS DIAS EN VIGENCIA
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes days in force (DVIG) as worked days minus the paid-absence days DVAC, DIASC and
        ' DPXP, taken from those concepts' current Totals.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasPagados As Double = 0
        Dim DiasNoPagados As Double = 0
        Try
            cTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS
            With cCONCEPTOS
                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    DiasPagados = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                    ' DiasNoPagados only takes part in the quincenal check below, not in the
                    ' subtraction.
                    DiasNoPagados = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    ' Example: 15 worked days with 3 vacation days and no DIASC or DPXP gives DVIG
                    ' 12.
                    .Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - DiasPagados
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' When PagoVigencia is "NO" and the category starts with "Q", unpaid days
                        ' exceeding worked days reset DVIG to the full worked days.
                        If Mid(oPERIODO.Categoria, 1, 1) = "Q" And DiasNoPagados > cTRABAJADOR.DiasTrabajados Then
                            .Item("DVIG").Total = cTRABAJADOR.DiasTrabajados
                        End If
                    End If

                    ' Clamped to zero, since paid days can exceed worked days.
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'SE ACTUALIZARAN LOS DIAS DE NOMINA
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes payroll days (DNOM); in the normal branch it also refreshes the absence Cap1
        ' values and rebuilds the absence total DAUS.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasPagados As Double = 0
        Dim DiasNoPagados As Double = 0
        Dim DiasPeriodo As Double = 0
        Try
            cTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            With cCONCEPTOS
                'Valido los dias de nomina capturados
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    ' A captured DNOM also overwrites DVIG's Total, so the two agree after this
                    ' call.
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else

                    ' A captured DVIG comes next in priority, and DNOM simply copies its Total.
                    If .Item("DVIG").Capturado Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    ElseIf gPARAMS02.PagoVigencia = "SI" Then
                        'QUINCENAL CON PAGO DE VIGENCIA***************************************************************
                        .Item("DNOM").Total = cTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        ' With vigencia payment, DiasPagados and DiasNoPagados are still 0 at this
                        ' point, so DNOM ends as worked days minus DVAC plus SEPD; e.g. 15 − 3 + 2
                        ' = 14.
                        DiasPeriodo = .Item("DNOM").Total
                        .Item("DNOM").Total = DiasPeriodo - (DiasPagados + DiasNoPagados) + .Item("SEPD").Total
                    Else
                        'NOMINA NORMAL******************************************************************************
                        'DIAS EN CONTRATO
                        DiasPeriodo = cTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                        ' In normal payroll, contract days are worked days plus SEPD, so SEPD must
                        ' already hold this period's value. Paid days are DVAC plus DIASC.
                        DiasPagados = .Item("DVAC").Total + .Item("DIASC").Total
                        DiasNoPagados = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DNOM").Total = DiasPeriodo - DiasPagados 'total de d. periodo menos vigencia

                        'MODIFICACION SYTEFEN *******************
                        If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

                        ' Each absence Total is copied into its Cap1, so Cap1 mirrors the computed
                        ' absences. DAUS's Cap1 and Total are then built from those eight
                        ' concepts.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total

                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        '''LINEA DEBAJO NUEVA PARA CORREGIR PRIMEROS 16 DIAS.
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        ' Absences are subtracted after the first clamp. Example: 15 worked days
                        ' plus SEPD 2.5, minus DVAC 2, gives 15.5; with DIASF 1 and DINCAP 2, DAUS
                        ' is 3 and DNOM ends at 12.5.
                        .Item("DNOM").Total -= .Item("DAUS").Total

                    End If
                End If
            End With
            ' This final clamp covers every branch, including a captured negative Cap1.
            If cCONCEPTOS.Item("DNOM").Total < 0 Then cCONCEPTOS.Item("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seventh-day allowance SEPD as one sixth of payroll or vigencia days, then
    ''' refreshes DAUS when vigencia is not paid.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim aux
        Dim i As Integer = 0

        Try
            cTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            With cCONCEPTOS
                If .Item("SEPD").Capturado Then
                    .Item("SEPD").Total = .Item("SEPD").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Without vigencia payment the base is DNOM, otherwise DVIG; e.g. DNOM 12
                        ' gives SEPD 2. aux is untyped, so the quotient keeps its fraction, e.g.
                        ' 13 gives about 2.17.
                        aux = .Item("DNOM").Total / 6
                    Else
                        aux = .Item("DVIG").Total / 6
                    End If

                    .Item("SEPD").Cap1 = aux
                    .Item("SEPD").Total = aux
                    ' Seven-day periods get no seventh-day allowance: both Cap1 and Total are
                    ' zeroed after the division.
                    If oPERIODO.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0
                    End If
                End If

                ' DAUS is recomputed from the same eight absence concepts whenever PagoVigencia is
                ' "NO", even when SEPD was captured, so a later provision sees current absences.
                If gPARAMS02.PagoVigencia = "NO" Then
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day allowance on advance vacations is one sixth of DVAA's Total, e.g. 6 days give 1,
    ''' unless SEPVA was captured; DVAA must be computed first.
    ''' </summary>
    Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("SEPVA").Capturado Then
                            .Item("SEPVA").Total = .Item("SEPVA").Cap1
                        Else
                            .Item("SEPVA").Total = .Item("DVAA").Total / 6
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISIONES"
    'CALCULO: $49 que no debe llevar CP y AA yt que se solicita llevar ex-49 para identificar las provisiones.

    '49 PREVISION SOCIAL 
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds into concept 49 the Total of every perception (type "P") whose key appears in
        ' gPARAMS02.ConceptosPrevisionSocial, then mirrors the result into EX49.
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oCON As CLS_CONCEPTO
        Dim cCLAVE As String

        Try

            cTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            For Each oCON In mCONCEPTOS
                ' Matching wraps keys in commas: the list, stripped of spaces and prefixed with a
                ' comma, must contain ",KEY,". A key therefore matches only when a comma follows
                ' it in the list; e.g. "A1,B2," matches B2, but "A1,B2" does not.
                cCLAVE = oCON.Clave.Trim & ","
                If Not (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & cCLAVE) = 0) And oCON.TipoConcepto.Trim = "P" Then
                    ' The sum is added onto whatever 49 already holds, because nothing resets it
                    ' before the loop.
                    cCONCEPTOS.Item("49").Total += oCON.Total 'EXENTOS +PERCEPCIONES GRAVADAS .
                End If
            Next

            cCONCEPTOS.Item("EX49").Total = cCONCEPTOS.Item("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    'SUMA DE EXENTOS PERCEPCIONES Y 49 PREVISION SOCIAL 
    'NO SE SUMA CP Y AA PORQUEN ESTOS NO TIENEN EXENTOS LG+EX
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sums the Exento amounts into EXEN, which EXDED and EXNDE later split.
        Dim oCON As CLS_CONCEPTO
        Dim dEXEN As Double

        Try

            dEXEN = 0
            For Each oCON In mCONCEPTOS
                ' A concept counts if it is a perception with a nonzero Total, or if its key is
                ' 49, whatever its type or Total. The sum starts at 0 on each call, so EXEN is
                ' replaced rather than accumulated.
                If (oCON.TipoConcepto.Trim = "P" And Not oCON.Total = 0) Or oCON.Clave.Trim = "49" Then
                    dEXEN += oCON.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = dEXEN

        Catch ex As Exception

            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)

        End Try
    End Function


    'CALCULO: EXEN*FACTOR SUBSIDIO 
    'ESTA FORMULA  SE CUMPLE SII EL FACTOR ES DIFERENTE DE CERO ,ESTO DEL MOMENTO  NO PASA POR QUE TODO ESTA A CERO Y PARA LOS
    'PRIMEROS CUATRO DIAS SE DEJA EN CERO PARA QUE DEPENDIDO DE QUE HUBIESE EN TOTAL DE EXENTOS SE PONGA EL FACTOR 13 O 14 %
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Splits EXEN into a deductible part EXDED and a non-deductible part EXNDE by the
        ' percentage FactorSubcidio.
        Dim nPREDe As Double
        Dim nPRENo As Double
        Try
            With mCONCEPTOS
                ' With a factor of 0 nothing is written, so EXDED and EXNDE keep their previous
                ' Totals.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim WFACTSUB As Double = gPARAMS02.FactorSubcidio / 100
                    ' Example: EXEN 1000 and factor 13 give EXDED 130 and EXNDE 870; the two parts
                    ' always add back to EXEN.
                    nPREDe = .Item("EXEN").Total * WFACTSUB
                    nPRENo = .Item("EXEN").Total - nPREDe

                    .Item("EXDED").Total = nPREDe
                    .Item("EXNDE").Total = nPRENo

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    'CALCULO: VTOT-VIMP.DEDUCIBLE-CPGPF- VALOR INTEGRADO
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Delegates to GENERA_PERCEPCION_GRAVADA_ with the same three arguments; anything it
        ' throws is reported under this function's name.
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the employer IMSS provision PIMSP as the sum of eight branch amounts, each a daily
    ''' salary × contributing days × rate/100. The PRVIT and PRVCV branches are also stored
    ''' separately in PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X0_SDF As Double 'Salario diario fijo
        Dim X1_LP As Double 'Limite superior de 25 salarios minimos
        Dim XT_LP As Double 'Excedente de tres salarios minimos

        'TASAS APLICABLES
        Dim xcfp As Double
        Dim xcpp As Double
        Dim xpdp As Double
        Dim xcrpp As Double
        Dim RTIMSS As Double
        Dim xivp As Double
        Dim xguard As Double
        Dim xivst As Double
        Dim xretiro As Double
        Dim xcvp As Double
        Dim xAPINF As Double

        'CONCEPTOS CON PROVISION
        Dim PIMSS_FIJO As Double
        Dim PIMSS_EXCEDENTE As Double
        Dim PIMSS_DINERO As Double
        Dim PIMSS_ESPECIE As Double
        Dim PRVRT As Double
        Dim PRVIT As Double
        Dim PRVIS As Double
        Dim PRVCV As Double
        Dim PRVCI As Double

        Dim kLFil As DataRow()
        Dim rLC As DataRow

        Try


            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR


                        ' The reference daily amount is the UMA when PIMSP's AplicaUma is "SI",
                        ' otherwise the minimum wage. Its 25× and 3× multiples are the cap and
                        ' threshold used below; e.g. a reference of 100 gives 2500 and 300.
                        X0_SDF = IIf(mCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        X1_LP = X0_SDF * 25
                        XT_LP = X0_SDF * 3

                        'VARIABLES POR PERIODO
                        Dim WEJERC As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                        Dim DIASQ As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim AJEDCP As Integer = 0
                        Dim DIASER As Integer = 0


                        'DIASBAJAIMSS
                        DIASER = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total 'BB15-BK15
                        Dim DIASPI As Integer = mCONCEPTOS.Item("DINCAP").Total '=BK15

                        'PORCENTAJES QUE SE Obtiene en el recurso humano - administrator de personal-Entidades 
                        kLFil = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If kLFil.Length > 0 Then
                            rLC = kLFil(0)

                            xcfp = rLC("cfp")
                            xcpp = rLC("cpp")
                            xpdp = rLC("pdp")
                            xcrpp = rLC("crpp")
                            xivp = rLC("ivp")
                            xguard = rLC("guard")
                            xivst = rLC("ivst")
                            ' Only retiro, cvp and APINF default to 0 when null. A null in the
                            ' other rate columns makes the Double conversion throw, and PIMSP is
                            ' then not written.
                            xretiro = IIf(Not IsDBNull(rLC("retiro")), rLC("retiro"), 0)
                            xcvp = IIf(Not IsDBNull(rLC("cvp")), rLC("cvp"), 0)
                            xAPINF = IIf(Not IsDBNull(rLC("APINF")), rLC("APINF"), 0)

                        End If


                        RTIMSS = 0
                        ' The work-risk rate comes from the first employer-registration row for
                        ' the worker's key. Without a row it stays 0, so PRVRT is 0.
                        kLFil = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                        If kLFil.Length > 0 Then
                            rLC = kLFil(0)
                            RTIMSS = rLC("RIESGO_TRABAJO")
                        End If

                        '''PROVISIONES****************************************************************************************
                        'Primera Fijo Campo cfp  <<<<<<<<<<<<************Columna Y
                        PIMSS_FIJO = (X0_SDF * (mPERIODO.Dias + WEJERC + AJEDCP - DIASPI) * (xcfp / 100))

                        'Segunda Excedente Campo cpp  <<<<<<<<************Columna Z
                        If mTRABAJADOR.SueldoIntegrado > XT_LP Then
                            PIMSS_EXCEDENTE = ((mTRABAJADOR.SueldoIntegrado - XT_LP) * (mPERIODO.Dias + WEJERC + AJEDCP - DIASPI) * (xcpp / 100))
                        Else
                            PIMSS_EXCEDENTE = 0
                        End If

                        'Tercera Dinero Campo pdp <<<<<<<<************<<************Columna BD

                        PIMSS_DINERO = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + WEJERC + AJEDCP - DIASPI) * (xpdp / 100))

                        'In Especie Cuarta
                        PIMSS_ESPECIE = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + WEJERC + AJEDCP - DIASPI) * (xcrpp / 100))

                        'QRT  <<<<<<<<<<<<<*********************Columna AC
                        PRVRT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + WEJERC + AJEDCP - (DIASPI + DIASER)) * (RTIMSS / 100)

                        'AD = Prima incapacidad relativa trabajo
                        'QIT <<<<<<<<<<<<<*********************Columna AD
                        If mTRABAJADOR.SueldoIntegrado >= X1_LP Then
                            PRVIT = (X0_SDF * xivst * (mPERIODO.Dias + WEJERC - (DIASPI + DIASER)) * (xivp / 100))
                        Else
                            PRVIT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + WEJERC + AJEDCP - (DIASPI + DIASER)) * (xivp / 100)
                        End If


                        'AE = Riesgo Imss
                        'QE <<<<<<<<<<<<<*********************Columna AE
                        PRVIS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + WEJERC + AJEDCP - (DIASPI + DIASER)) * (xguard / 100)


                        ' The same 25× cap switches PRVCV's salary base to reference × xivst.
                        If mTRABAJADOR.SueldoIntegrado >= X1_LP Then
                            'BD = prima cesantia y vejez
                            'QF = facul gasto administ
                            'QD = imss fijo
                            'PROIV (primer salario minimo)
                            PRVCV = (X0_SDF * xivst * (mPERIODO.Dias + WEJERC + AJEDCP - (DIASPI + DIASER)) * (xcvp / 100)) 'esto solo pasa antes del infonavit (BD+QF+QD+(9,10,11)
                            PRVCI = (X0_SDF * xivst * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + AJEDCP) * (xAPINF / 100)) 'esto solo pasa antes del infonavit (BD+QF+QD+(9,10,11)
                        Else
                            PRVCV = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + WEJERC + AJEDCP - (DIASPI + DIASER)) * (xcvp / 100)) 'esto solo pasa antes del infonavit (BD+QF+QD+(9,10,11)
                            PRVCI = (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + AJEDCP) * (xAPINF / 100)) 'esto solo pasa antes del infonavit (BD+QF+QD+(9,10,11)
                        End If

                        mCONCEPTOS.Item("PROIV").Total = PRVIT
                        mCONCEPTOS.Item("PROCV").Total = PRVCV
                        ' PRVIT and PRVCV are stored on their own and also included in PIMSP, so
                        ' PIMSP already contains the amounts placed in PROIV and PROCV.
                        mCONCEPTOS.Item("PIMSP").Total = PIMSS_FIJO + PIMSS_EXCEDENTE + PIMSS_DINERO + PIMSS_ESPECIE + PRVRT + PRVIT + PRVIS + PRVCV

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    '''INFONAVIT PRIMER PAGO 5%
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the INFONAVIT provision PINFP as integrated salary × contributing days × 5%.
        Dim WEJERC As Integer
        Dim DPISUQ As Integer
        Dim DIASQ As Integer
        Dim DIASEI As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Categories starting with "S" add one day, as in the IMSS provision.
                        WEJERC = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)

                        DIASQ = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        DPISUQ = 0
                        ' One extra day (DPISUQ) applies only when all of these hold: the period's
                        ' starting month has 31 days, the category starts with "Q", the period
                        ' closes the month, the worker type starts with "C", and PagoConfianza is
                        ' set.
                        If DIASQ = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            DPISUQ = 1
                        End If

                        ' All absence days in DAUS are removed. Example: salary 500, 15 days,
                        ' DPISUQ 1 and DAUS 2 give 500 × 14 × 0.05 = 350.
                        DIASEI = mCONCEPTOS.Item("DAUS").Total
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + WEJERC + DPISUQ - DIASEI) * 0.05
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

#End Region



End Class
