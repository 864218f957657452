' Computes a run of earnings concepts for one worker and period: Sunday premium, vacation pay and
' its variants, vacation premium and two captured bonuses. Each routine reads and writes entries
' of a concept collection keyed by code strings. It sets a concept's Total and splits it into
' Exento and Gravado. It adds the taxable part to the running PGR1 total and, for capped concepts,
' the exempt part to EXEN through a companion EX entry. Later routines read values that earlier
' ones wrote: the Cap1 days of 20 and 20A feed 20B and the proportional 21, and DVAC is shared by
' 20 and 20A, so call order matters. Limits and exclusion lists come from the shared gPARAMS02
' settings, and each routine shows its own error in a message box without rethrowing, leaving the
' collection partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.BASE_DE_DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

#Region " INICIO PERCEPCIONES "

#Region "SUELDOS,FALTAS E INCAPACIDADES"


#End Region


    ''' <summary>
    ''' Pays the Sunday premium as days × SueldoDiario × PrimaDominical. The exempt part is capped
    ''' at one UMA_Diario per day and the excess goes to PGR1. No return type is declared, so
    ''' callers get Nothing; the result lives in the collection.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mVarPERIODO As CLS_PERIODO = mPERIODO
            Dim UMA_AUMENTADO As Double

            ' Concept 19 is computed only when captured; otherwise its Total, Exento and Gravado
            ' keep the values they already had.
            If mVarCONCEPTOS.Item("19").Capturado Then
                If mVarCONCEPTOS.Item("19").Cap1 <> 0 Then
                    ' Each exclusion list is searched for the value wrapped in commas, so a list
                    ' stored as ",A,B," matches "B" but not a partial code such as "AB". A list
                    ' needs a comma at each end for its first and last entries to match.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mVarTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        mVarCONCEPTOS.Item("19").Cap1 = 0
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mVarTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        mVarCONCEPTOS.Item("19").Cap1 = 0
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mVarTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        mVarCONCEPTOS.Item("19").Cap1 = 0
                    End If
                    ' A worker whose first or second rest day is DOMINGO also has Cap1 cleared.
                    ' All four exclusions clear only Cap1, so a nonzero Cap2 below still pays.
                    If mVarTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mVarTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        mVarCONCEPTOS.Item("19").Cap1 = 0
                    End If
                End If

                ' Example: Cap2 = 2, SueldoDiario = 500 and PrimaDominical = 0.25 give a Total of
                ' 250. With UMA_Diario = 100 the cap is 200, so EX19 and Exento become 200,
                ' Gravado is 50 and PGR1 grows by 50.
                If mVarCONCEPTOS.Item("19").Cap2 <> 0 Then
                    mVarCONCEPTOS.Item("19").Total = mVarCONCEPTOS.Item("19").Cap2 * mVarTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    UMA_AUMENTADO = gPARAMS02.UMA_Diario
                    If mVarCONCEPTOS.Item("19").Total > UMA_AUMENTADO * mVarCONCEPTOS.Item("19").Cap2 Then
                        mVarCONCEPTOS.Item("EX19").Total = UMA_AUMENTADO * mVarCONCEPTOS.Item("19").Cap2


                        mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + (mVarCONCEPTOS.Item("19").Total - UMA_AUMENTADO * mVarCONCEPTOS.Item("19").Cap2)
                        mVarCONCEPTOS.Item("19").Exento = UMA_AUMENTADO * mVarCONCEPTOS.Item("19").Cap2
                        mVarCONCEPTOS.Item("19").Gravado = mVarCONCEPTOS.Item("19").Total - mVarCONCEPTOS.Item("19").Exento
                    Else
                        ' Under the cap the whole amount is exempt and Gravado is 0, so nothing is
                        ' added to PGR1.
                        mVarCONCEPTOS.Item("EX19").Total = mVarCONCEPTOS.Item("19").Total
                        mVarCONCEPTOS.Item("19").Exento = mVarCONCEPTOS.Item("19").Total
                        mVarCONCEPTOS.Item("19").Gravado = mVarCONCEPTOS.Item("19").Total - mVarCONCEPTOS.Item("19").Exento
                    End If
                ElseIf mVarCONCEPTOS.Item("19").Cap1 <> 0 Then
                    ' Same split as the Cap2 branch, using Cap1 as the day count. If the
                    ' exclusions above zeroed Cap1, this branch does not run.
                    mVarCONCEPTOS.Item("19").Total = mVarCONCEPTOS.Item("19").Cap1 * mVarTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    UMA_AUMENTADO = gPARAMS02.UMA_Diario
                    If mVarCONCEPTOS.Item("19").Total > UMA_AUMENTADO * mVarCONCEPTOS.Item("19").Cap1 Then
                        mVarCONCEPTOS.Item("EX19").Total = UMA_AUMENTADO * mVarCONCEPTOS.Item("19").Cap1
                        mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + (mVarCONCEPTOS.Item("19").Total - UMA_AUMENTADO * mVarCONCEPTOS.Item("19").Cap1)
                        mVarCONCEPTOS.Item("19").Exento = UMA_AUMENTADO * mVarCONCEPTOS.Item("19").Cap1
                        mVarCONCEPTOS.Item("19").Gravado = mVarCONCEPTOS.Item("19").Total - mVarCONCEPTOS.Item("19").Exento
                    Else
                        mVarCONCEPTOS.Item("EX19").Total = mVarCONCEPTOS.Item("19").Total
                        mVarCONCEPTOS.Item("19").Exento = mVarCONCEPTOS.Item("19").Total
                        mVarCONCEPTOS.Item("19").Gravado = mVarCONCEPTOS.Item("19").Total - mVarCONCEPTOS.Item("19").Exento
                    End If
                End If
            End If
            ' Runs on every call, even when 19 is not captured, adding whatever EX19 holds to the
            ' EXEN running total.
            mVarCONCEPTOS.Item("EXEN").Total = mVarCONCEPTOS.Item("EXEN").Total + mVarCONCEPTOS.Item("EX19").Total
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller continues with whatever concept
            ' values were set before the failure.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays vacation days at SueldoDiario, fully taxable. A captured Cap1 is a day count and is
    ''' mirrored into DVAC. A captured Cap2 is taken as the amount itself. A captured concept with
    ''' both zero keeps the Total it already had. Without capture, the day count comes from
    ''' DVAC.Total.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Mid_Categoria As String
            Dim mVarPERIODO As CLS_PERIODO = mPERIODO
            Dim Sept_Dia As Double = 0
            Dim dias_vaca As Double = 0

            If mVarCONCEPTOS.Item("20").Capturado Then
                If mVarCONCEPTOS.Item("20").Cap1 <> 0 Then
                    mVarCONCEPTOS.Item("20").Total = mVarCONCEPTOS.Item("20").Cap1 * mVarTRABAJADOR.SueldoDiario
                    mVarCONCEPTOS.Item("DVAC").Cap1 = mVarCONCEPTOS.Item("20").Cap1
                    mVarCONCEPTOS.Item("DVAC").Total = mVarCONCEPTOS.Item("20").Cap1
                ElseIf mVarCONCEPTOS.Item("20").Cap2 <> 0 Then
                    mVarCONCEPTOS.Item("20").Total = mVarCONCEPTOS.Item("20").Cap2
                End If
            Else
                If mVarCONCEPTOS.Item("DVAC").Total > 0 Then
                    dias_vaca = mVarCONCEPTOS.Item("DVAC").Total
                    ' Both branches on the first letter of the period Categoria give the same
                    ' result: Total = SueldoDiario × DVAC days, Cap1 = days and Cap2 = 0, because
                    ' Sept_Dia stays 0 in each. Example: 4 days at 500 give 2000.
                    Mid_Categoria = Mid(mVarPERIODO.Categoria, 1, 1)
                    If Mid_Categoria = "S" Then
                        mVarCONCEPTOS.Item("20").Total = mVarTRABAJADOR.SueldoDiario * dias_vaca
                        mVarCONCEPTOS.Item("20").Cap1 = dias_vaca
                        mVarCONCEPTOS.Item("20").Cap2 = Sept_Dia
                    Else
                        Sept_Dia = 0
                        mVarCONCEPTOS.Item("20").Total = mVarTRABAJADOR.SueldoDiario * dias_vaca
                        mVarCONCEPTOS.Item("20").Cap1 = dias_vaca
                        mVarCONCEPTOS.Item("20").Cap2 = Sept_Dia
                    End If
                Else
                    ' With no capture and no DVAC days, concept 20 is reset to zero, which 20B and
                    ' the proportional premium then read as zero days.
                    mVarCONCEPTOS.Item("20").Total = 0
                    mVarCONCEPTOS.Item("20").Cap1 = 0
                    mVarCONCEPTOS.Item("20").Cap2 = 0
                End If
            End If

            ' Everything paid here is taxable: the whole Total goes to PGR1 and Exento is forced
            ' to 0.
            mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + mVarCONCEPTOS.Item("20").Total
            mVarCONCEPTOS.Item("20").Exento = 0
            mVarCONCEPTOS.Item("20").Gravado = mVarCONCEPTOS.Item("20").Total - mVarCONCEPTOS.Item("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays untaken vacation days at SueldoDiario, fully taxable. When captured, Cap1 days drive
    ''' the amount and overwrite DVAC.Cap1, replacing any value p_20_VACACIONES_ put there; a
    ''' captured Cap1 of 0 pays nothing. Without capture it pays DVAC.Total days and records them in
    ''' Cap1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mVarCONCEPTOS.Item("20A").Capturado Then
                If mVarCONCEPTOS.Item("20A").Cap1 <> 0 Then
                    mVarCONCEPTOS.Item("20A").Total = mVarCONCEPTOS.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    mVarCONCEPTOS.Item("DVAC").Cap1 = mVarCONCEPTOS.Item("20A").Cap1
                Else
                    mVarCONCEPTOS.Item("20A").Total = 0
                    mVarCONCEPTOS.Item("DVAC").Cap1 = mVarCONCEPTOS.Item("20A").Cap1
                End If
            Else
                mVarCONCEPTOS.Item("20A").Total = mTRABAJADOR.SueldoDiario * mVarCONCEPTOS.Item("DVAC").Total
                mVarCONCEPTOS.Item("20A").Cap1 = mVarCONCEPTOS.Item("DVAC").Total
            End If
            mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + mVarCONCEPTOS.Item("20A").Total
            mVarCONCEPTOS.Item("20A").Exento = 0
            mVarCONCEPTOS.Item("20A").Gravado = mVarCONCEPTOS.Item("20A").Total - mVarCONCEPTOS.Item("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays a vacation gratuity, fully taxable and added to PGR1. Total is reset to 0 first, so
    ''' ineligible factor types contribute nothing.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            mVarCONCEPTOS.Item("20B").Total = 0
            ' This is a substring search inside the text "SA,SE", so "SA" and "SE" pass, and so do
            ' fragments such as "S" or "A". An empty TipoFactor passes too, because InStr returns
            ' 1 for an empty search string.
            If InStr("SA,SE", mVarTRABAJADOR.TipoFactor.Trim) <> 0 Then
                If mVarCONCEPTOS.Item("20B").Capturado Then
                    mVarCONCEPTOS.Item("20B").Total = mVarCONCEPTOS.Item("20B").Cap1
                Else
                    ' Without capture, the amount is 6 times the day counts left in Cap1 of 20 and
                    ' 20A, so this must run after both. Example: 3 vacation days plus 2 untaken
                    ' days give 30.
                    mVarCONCEPTOS.Item("20B").Total = 6 * (mVarCONCEPTOS.Item("20").Cap1 + mVarCONCEPTOS.Item("20A").Cap1)
                End If
                mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + mVarCONCEPTOS.Item("20B").Total
                mVarCONCEPTOS.Item("20B").Exento = 0
                mVarCONCEPTOS.Item("20B").Gravado = mVarCONCEPTOS.Item("20B").Total - mVarCONCEPTOS.Item("20B").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to periods whose Categoria starts with "S". A captured Cap1 is taken directly
    ''' as the amount. An uncaptured concept is set to zero days and zero amount, and SEPD gains
    ''' nothing. Either way the amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SePago_Vac As Double
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mVarPERIODO As CLS_PERIODO = mPERIODO
            If Mid(mVarPERIODO.Categoria, 1, 1) = "S" Then
                If mVarCONCEPTOS.Item("20C").Capturado Then
                    mVarCONCEPTOS.Item("20C").Total = mVarCONCEPTOS.Item("20C").Cap1
                Else
                    SePago_Vac = 0
                    mVarCONCEPTOS.Item("20C").Cap1 = SePago_Vac
                    mVarCONCEPTOS.Item("20C").Total = SePago_Vac * mVarTRABAJADOR.SueldoDiario
                    mVarCONCEPTOS.Item("SEPD").Total = mVarCONCEPTOS.Item("SEPD").Total + SePago_Vac
                End If
                mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + mVarCONCEPTOS.Item("20C").Total
                mVarCONCEPTOS.Item("20C").Exento = 0
                mVarCONCEPTOS.Item("20C").Gravado = mVarCONCEPTOS.Item("20C").Total - mVarCONCEPTOS.Item("20C").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the vacation premium. A captured concept is priced here from Cap1 days, a Cap2
    ''' percent or a Cap3 amount, with a flat exempt cap of 15 × UMA_Diario that ignores yearly
    ''' accumulations. An uncaptured concept is handed to one of three routines chosen by
    ''' TipoPrimaVacacional; any other setting leaves 21 unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mVarPERIODO As CLS_PERIODO = mPERIODO
            Dim mVarCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim UMA_1 As Double
            If mVarCONCEPTOS.Item("21").Capturado Then
                If mVarCONCEPTOS.Item("21").Cap1 <> 0 Then   'SI ES PAGO DE FINIQUITO MANDAN LOS DIAS QUE CORRESPONDAN
                    ' Example: 6 days, SueldoDiario 500 and f_pvaca 25 give 6 × 500 × 0.25 = 750.
                    mVarCONCEPTOS.Item("21").Total = _
                    mVarCONCEPTOS.Item("21").Cap1 * mVarTRABAJADOR.SueldoDiario * (mVarTRABAJADOR.f_pvaca / 100)
                ElseIf mVarCONCEPTOS.Item("21").Cap2 <> 0 Then   'SI ES PAGO DE FINIQUITO MANDAN LOS DIAS QUE CORRESPONDAN
                    ' Cap1 is 0 here, so the Cap2 percent is taken of the vacation pay in 20.
                    mVarCONCEPTOS.Item("21").Total = _
                    mVarCONCEPTOS.Item("20").Total * (mVarCONCEPTOS.Item("21").Cap2 / 100)
                Else
                    ' With Cap1 and Cap2 both zero, Cap3 is the amount itself, possibly 0.
                    mVarCONCEPTOS.Item("21").Total = mVarCONCEPTOS.Item("21").Cap3
                End If
                ' Example: with UMA_Diario = 100 the cap is 1500. A Total of 2000 gives EX21 and
                ' Exento of 1500, Gravado of 500 and 500 added to PGR1, while a Total of 1200 is
                ' wholly exempt.
                UMA_1 = gPARAMS02.UMA_Diario * 15
                If mVarCONCEPTOS.Item("21").Total > UMA_1 And mVarCONCEPTOS.Item("21").Total > 0 Then
                    mVarCONCEPTOS.Item("EX21").Total = UMA_1
                    mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + (mVarCONCEPTOS.Item("21").Total - UMA_1)
                    mVarCONCEPTOS.Item("21").Total = mVarCONCEPTOS.Item("21").Total
                    mVarCONCEPTOS.Item("21").Exento = UMA_1
                    mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                Else
                    mVarCONCEPTOS.Item("EX21").Total = mVarCONCEPTOS.Item("21").Total
                    mVarCONCEPTOS.Item("21").Exento = mVarCONCEPTOS.Item("21").Total
                    mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                End If
            Else
                ' "P" and "A" compute the amount from vacation data, while "C" only splits a Total
                ' already present into exempt and taxable parts.
                If gPARAMS02.TipoPrimaVacacional = "P" Then 'PROPORCIONAL
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mVarTRABAJADOR, mVarPERIODO, mVarCONCEPTOS, mVarCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then  'ANIVERSARIO
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mVarTRABAJADOR, mVarPERIODO, mVarCONCEPTOS, mVarCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then   'SE DEBEN CAPTURAR LOS DIAS POR PAGAR   FALLA POR AMBAS CON FINIQUITOS
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mVarTRABAJADOR, mVarPERIODO, mVarCONCEPTOS, mVarCONCEPTOSANUALES)
                End If
            End If
            ' DPVA receives 21's Cap1. That is a day count on the day-based paths and 0 when the
            ' premium was taken as a percent or a fixed amount.
            If mVarCONCEPTOS.Item("21").Total <> 0 Then
                mVarCONCEPTOS.Item("DPVA").Total = mVarCONCEPTOS.Item("21").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices the premium from vacation paid in this run, so it must run after p_20_VACACIONES_ and
    ''' p_20A_VAC_NO_DISF_. It uses the Cap1 days of 20 and 20A when any were recorded, otherwise a
    ''' percent of their Totals. The exempt part is limited by what is left of 15 × UMA_Diario for
    ''' the year, according to the EX21 yearly accumulation.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mVarPERIODO As CLS_PERIODO = mPERIODO
            Dim mVarCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim PV_Monto1 As Double
            Dim UMA_1 As Double
            Dim Dias_Vac As Double
            UMA_1 = gPARAMS02.UMA_Diario * 15
            Dias_Vac = mVarCONCEPTOS.Item("20").Cap1 + mVarCONCEPTOS.Item("20A").Cap1
            ' Cap1, Cap2 and Cap3 record the base used: days and percent here, or 0 days, the
            ' percent and the money base in the Else branch. Example: 20 and 20A amounts totalling
            ' 3000 at f_pvaca 25 give 750, with Cap3 = 3000.
            If Dias_Vac <> 0 Then
                mVarCONCEPTOS.Item("21").Total = Dias_Vac * mVarTRABAJADOR.SueldoDiario * (mVarTRABAJADOR.f_pvaca / 100)
                mVarCONCEPTOS.Item("21").Cap1 = Dias_Vac
                mVarCONCEPTOS.Item("21").Cap2 = mVarTRABAJADOR.f_pvaca
                mVarCONCEPTOS.Item("21").Cap3 = 0
            Else
                mVarCONCEPTOS.Item("21").Total = (mVarCONCEPTOS.Item("20").Total + mVarCONCEPTOS.Item("20A").Total) * (mVarTRABAJADOR.f_pvaca / 100)
                mVarCONCEPTOS.Item("21").Cap1 = 0
                mVarCONCEPTOS.Item("21").Cap2 = mVarTRABAJADOR.f_pvaca
                mVarCONCEPTOS.Item("21").Cap3 = mVarCONCEPTOS.Item("20").Total + mVarCONCEPTOS.Item("20A").Total
            End If
            ' Yearly room is the full 15 × UMA_Diario in the first period of the year, otherwise
            ' that cap minus EX21's AcumuladoAnual, clamped at 0. Example: a cap of 1500 with 1000
            ' already accumulated leaves 500.
            If Not mVarCONCEPTOSANUALES Is Nothing Then
                With mVarCONCEPTOSANUALES.Item("EX21")
                    If mVarPERIODO.IsAnioInicio Then
                        PV_Monto1 = UMA_1
                    Else
                        ' Comparing the text forms treats a cap and an accumulation that print the
                        ' same as equal. That yields exactly 0 room instead of a tiny
                        ' floating-point remainder.
                        If UMA_1.ToString = .AcumuladoAnual.ToString Then
                            PV_Monto1 = 0
                        Else
                            PV_Monto1 = UMA_1 - .AcumuladoAnual
                        End If
                    End If
                    If PV_Monto1 < 0 Then
                        PV_Monto1 = 0
                    End If
                End With
                ' Room above the Total makes the whole premium exempt, with nothing added to PGR1.
                If PV_Monto1 > mVarCONCEPTOS.Item("21").Total Then
                    mVarCONCEPTOS.Item("EX21").Total = CDbl(mVarCONCEPTOS.Item("21").Total)
                    mVarCONCEPTOS.Item("21").Exento = CDbl(mVarCONCEPTOS.Item("21").Total)  'Para no haya DIFERENCIAS PROY vs FISCAL
                    mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                ElseIf PV_Monto1 > 0 Then
                    ' Partial room: with 500 of room and a Total of 750, EX21 and Exento become
                    ' 500, Gravado becomes 250 and PGR1 grows by 250.
                    mVarCONCEPTOS.Item("EX21").Total = PV_Monto1
                    mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + (mVarCONCEPTOS.Item("21").Total - PV_Monto1)
                    mVarCONCEPTOS.Item("21").Exento = CDbl(PV_Monto1)
                    mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                Else
                    ' With no room left, EX21 and Exento are set to a token 0.01 while Gravado
                    ' takes the full Total.
                    mVarCONCEPTOS.Item("EX21").Total = 0.01
                    mVarCONCEPTOS.Item("21").Exento = CDbl(0.01)  'Para no haya DIFERENCIAS PROY vs FISCAL
                    mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total
                End If
            Else
                If UMA_1 > mVarCONCEPTOS.Item("21").Total And mVarCONCEPTOS.Item("21").Total > 0 Then
                    mVarCONCEPTOS.Item("EX21").Total = UMA_1
                    mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + (mVarCONCEPTOS.Item("21").Total - UMA_1)
                    mVarCONCEPTOS.Item("21").Exento = UMA_1
                    mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                Else
                    mVarCONCEPTOS.Item("EX21").Total = mVarCONCEPTOS.Item("21").Total
                    mVarCONCEPTOS.Item("21").Exento = CDbl(mVarCONCEPTOS.Item("21").Total)  'Para no haya DIFERENCIAS PROY vs FISCAL
                    mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                End If
            End If
            ' EX21, whichever branch set it, is added to the EXEN running total.
            mVarCONCEPTOS.Item("EXEN").Total = mVarCONCEPTOS.Item("EXEN").Total + mVarCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Pays the premium once a year, in the period or month that holds the worker's hiring
    ''' anniversary, as f_vaca days × SueldoDiario × f_pvaca / 100. Outside that window concept 21
    ''' is left as it was, though EXEN still receives whatever EX21 holds.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mVarPERIODO As CLS_PERIODO = mPERIODO
            Dim mVarCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim Es_Aniv As Boolean = False
            Dim Fecha1, Fecha2 As Date
            Dim Texto_Aniv As Date
            Dim Antig As Double = 0
            Dim Monto_Maximo_Ctrl As Double
            Dim Ben_Vac As Integer = 0
            Dim Ben_Vac_P As Integer = 0
            Dim Fecha_Ingreso As Date
            Monto_Maximo_Ctrl = gPARAMS02.UMA_Diario * 15
            ' A hire date left at the Date default falls back to FechaAlta.
            Fecha_Ingreso = IIf(mVarTRABAJADOR.FechaIngreso = Nothing, mVarTRABAJADOR.FechaAlta, mVarTRABAJADOR.FechaIngreso)
            ' A February 29 hire date is moved to February 28 when the period year is flagged as
            ' not leap. Building the anniversary below with day 29 in such a year would throw.
            If Not mVarPERIODO.IsBisiesto And Fecha_Ingreso.Day.ToString = "29" And Fecha_Ingreso.Month.ToString = "2" Then
                Fecha_Ingreso = Fecha_Ingreso.AddDays(-1)
            End If
            ' The anniversary and the month bounds below are built from their year, month and day
            ' parts, whatever the current culture.
            Texto_Aniv = New Date(mVarPERIODO.Ejercicio, Fecha_Ingreso.Month, Fecha_Ingreso.Day)
            ' "PA" uses the period's own dates and always checks. "IM" and "FM" use the whole
            ' accumulation month, from day 1 to Dias_Mes, and check only in the month's first or
            ' last period respectively. Any other setting leaves Es_Aniv False, so nothing is
            ' paid.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                Fecha1 = mVarPERIODO.FechaInicial
                Fecha2 = mVarPERIODO.FechaFinal
                Es_Aniv = True
            ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                Fecha1 = New Date(mVarPERIODO.Ejercicio, mVarPERIODO.MesAcumula, 1)
                Fecha2 = New Date(mVarPERIODO.Ejercicio, mVarPERIODO.MesAcumula, mVarPERIODO.Dias_Mes)
                If mVarPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then Es_Aniv = True
                If mVarPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then Es_Aniv = True
            End If
            ' Both locals are Integer, so a fractional f_vaca or f_pvaca is rounded on assignment.
            Ben_Vac = mVarTRABAJADOR.f_vaca
            Ben_Vac_P = mVarTRABAJADOR.f_pvaca
            ' Pays only if the worker was hired before the window opens and this year's
            ' anniversary falls inside it, both ends included. Example: an anniversary on the 10th
            ' qualifies for a window from the 4th to the 10th, but not for one starting on the
            ' 11th.
            If Es_Aniv And Fecha_Ingreso < Fecha1 And Fecha1 <= Texto_Aniv And Fecha2 >= Texto_Aniv Then
                Antig = DateDiff(DateInterval.Day, Fecha_Ingreso, mVarPERIODO.FechaInicial.AddMonths(-2)) / 365
                Antig = Decimal.Truncate(CDec(Antig))
                Antig = Antig + 1
                ' Example: f_vaca 12, SueldoDiario 500 and f_pvaca 25 give 1500, with Cap1 = 12.
                mVarCONCEPTOS.Item("21").Total = Ben_Vac * mVarTRABAJADOR.SueldoDiario * (Ben_Vac_P / 100)
                mVarCONCEPTOS.Item("21").Cap1 = Ben_Vac
                If Not mVarCONCEPTOSANUALES Is Nothing Then
                    With mVarCONCEPTOSANUALES.Item("EX21")
                        Dim Monto As Double
                        ' Same yearly-room rule as the proportional routine: the full cap in the
                        ' first period of the year, otherwise the cap less EX21's AcumuladoAnual.
                        ' Equal text forms give 0 and negatives are clamped to 0.
                        If mVarPERIODO.IsAnioInicio Then
                            Monto = Monto_Maximo_Ctrl
                        Else
                            If Monto_Maximo_Ctrl.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                Monto = 0
                            Else
                                Monto = Monto_Maximo_Ctrl - .AcumuladoAnual
                            End If
                        End If

                        If Monto < 0 Then
                            Monto = 0
                        End If

                        ' Room above the Total makes it wholly exempt. Partial room is exempt up
                        ' to Monto, with the rest left in Gravado. No room records a token 0.01 as
                        ' exempt.
                        If Monto > mVarCONCEPTOS.Item("21").Total Then
                            mVarCONCEPTOS.Item("EX21").Total = CDbl(mVarCONCEPTOS.Item("21").Total)
                            mVarCONCEPTOS.Item("21").Exento = CDbl(mVarCONCEPTOS.Item("21").Total)
                            mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                        ElseIf Monto > 0 Then
                            mVarCONCEPTOS.Item("EX21").Total = Monto
                            mVarCONCEPTOS.Item("21").Exento = Monto  'Para no haya DIFERENCIAS PROY vs FISCAL
                            mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                        ElseIf Monto = 0 Then
                            mVarCONCEPTOS.Item("EX21").Total = CDbl(0.01)
                            mVarCONCEPTOS.Item("21").Exento = CDbl(0.01)
                            mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                        End If
                    End With
                Else
                    If Monto_Maximo_Ctrl > mVarCONCEPTOS.Item("21").Total And mVarCONCEPTOS.Item("21").Total > 0 Then
                        mVarCONCEPTOS.Item("EX21").Total = Monto_Maximo_Ctrl
                        mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + (mVarCONCEPTOS.Item("21").Total - Monto_Maximo_Ctrl)
                        mVarCONCEPTOS.Item("21").Exento = Monto_Maximo_Ctrl
                        mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                    Else
                        mVarCONCEPTOS.Item("EX21").Total = mVarCONCEPTOS.Item("21").Total
                        mVarCONCEPTOS.Item("21").Exento = mVarCONCEPTOS.Item("21").Total  'Para no haya DIFERENCIAS PROY vs FISCAL
                        mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                    End If
                End If
            End If
            ' Runs whether or not the anniversary fell in the window.
            mVarCONCEPTOS.Item("EXEN").Total = mVarCONCEPTOS.Item("EXEN").Total + mVarCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits a concept 21 Total that is already set into exempt and taxable parts; this routine
    ''' computes no amount. The limit is the yearly room left in 15 × UMA_Diario. It is reached from
    ''' p_21_PRIMA_VACACIONAL_ only when 21 is not captured, so it works on whatever Total the
    ''' concept holds on entry.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mVarTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mVarPERIODO As CLS_PERIODO = mPERIODO
            Dim mVarCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim Monto_Maximo As Double
            Dim Monto_Maximo_Ctrl As Double
            Monto_Maximo_Ctrl = gPARAMS02.UMA_Diario * 15
            If Not mVarCONCEPTOSANUALES Is Nothing Then
                With mVarCONCEPTOSANUALES.Item("EX21")
                    ' Room is the full cap in the first period of the year, otherwise the cap less
                    ' EX21's AcumuladoAnual, clamped at 0. Unlike the other two routines there is
                    ' no text-equality shortcut.
                    If mVarPERIODO.IsAnioInicio Then
                        Monto_Maximo = Monto_Maximo_Ctrl
                    Else
                        Monto_Maximo = Monto_Maximo_Ctrl - .AcumuladoAnual
                    End If
                    If Monto_Maximo < 0 Then
                        Monto_Maximo = 0
                    End If
                    ' Room strictly above the Total leaves it all exempt. Otherwise exemption
                    ' stops at the room and the rest goes to PGR1. Example: with 0 room, a Total
                    ' of 800 adds 800 to PGR1 and EX21 is 0.
                    If Monto_Maximo > mVarCONCEPTOS.Item("21").Total Then
                        mVarCONCEPTOS.Item("EX21").Total = CDbl(mVarCONCEPTOS.Item("21").Total)
                        mVarCONCEPTOS.Item("21").Exento = CDbl(mVarCONCEPTOS.Item("21").Total)  'Para no haya DIFERENCIAS PROY vs FISCAL
                        mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                    Else
                        mVarCONCEPTOS.Item("EX21").Total = Monto_Maximo
                        mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + (mVarCONCEPTOS.Item("21").Total - Monto_Maximo)
                        mVarCONCEPTOS.Item("21").Exento = Monto_Maximo
                        mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                    End If
                End With
            Else
                If Monto_Maximo_Ctrl > mVarCONCEPTOS.Item("21").Total And mVarCONCEPTOS.Item("21").Total > 0 Then
                    mVarCONCEPTOS.Item("EX21").Total = Monto_Maximo_Ctrl
                    mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + (mVarCONCEPTOS.Item("21").Total - Monto_Maximo_Ctrl)
                    mVarCONCEPTOS.Item("21").Exento = Monto_Maximo_Ctrl
                    mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                Else
                    mVarCONCEPTOS.Item("EX21").Total = mVarCONCEPTOS.Item("21").Total
                    mVarCONCEPTOS.Item("21").Exento = mVarCONCEPTOS.Item("21").Total  'Para no haya DIFERENCIAS PROY vs FISCAL
                    mVarCONCEPTOS.Item("21").Gravado = mVarCONCEPTOS.Item("21").Total - mVarCONCEPTOS.Item("21").Exento
                End If
            End If
            ' EXEN gains EX21 on every call.
            mVarCONCEPTOS.Item("EXEN").Total = mVarCONCEPTOS.Item("EXEN").Total + mVarCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, without checking Capturado.
    ''' When all three are zero the existing Total is kept. The amount is fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mVarCONCEPTOS.Item("22").Cap1 <> 0 Then
                mVarCONCEPTOS.Item("22").Total = mVarCONCEPTOS.Item("22").Cap1
            ElseIf mVarCONCEPTOS.Item("22").Cap2 <> 0 Then
                mVarCONCEPTOS.Item("22").Total = mVarCONCEPTOS.Item("22").Cap2
            ElseIf mVarCONCEPTOS.Item("22").Cap3 <> 0 Then
                mVarCONCEPTOS.Item("22").Total = mVarCONCEPTOS.Item("22").Cap3
            End If
            mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + mVarCONCEPTOS.Item("22").Total
            mVarCONCEPTOS.Item("22").Exento = 0
            mVarCONCEPTOS.Item("22").Gravado = mVarCONCEPTOS.Item("22").Total - mVarCONCEPTOS.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1 is the amount itself. Otherwise Cap2 is divided by 30 and multiplied by
    ''' DNOM.Total, e.g. 3000 / 30 × 15 = 1500. With both zero the existing Total is kept. The
    ''' amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVarCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mVarCONCEPTOS.Item("23").Cap1 <> 0 Then
                mVarCONCEPTOS.Item("23").Total = mVarCONCEPTOS.Item("23").Cap1
            ElseIf mVarCONCEPTOS.Item("23").Cap2 <> 0 Then
                mVarCONCEPTOS.Item("23").Total = (mVarCONCEPTOS.Item("23").Cap2 / 30) * mVarCONCEPTOS.Item("DNOM").Total
            End If
            mVarCONCEPTOS.Item("PGR1").Total = mVarCONCEPTOS.Item("PGR1").Total + mVarCONCEPTOS.Item("23").Total
            mVarCONCEPTOS.Item("23").Exento = 0
            mVarCONCEPTOS.Item("23").Gravado = mVarCONCEPTOS.Item("23").Total - mVarCONCEPTOS.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function


#End Region 'PERCEPCIONES


End Class
