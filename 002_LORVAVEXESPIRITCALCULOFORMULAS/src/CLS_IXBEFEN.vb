' Computes one worker's payroll concept amounts for a period by reading and writing entries of the
' shared concept collection, which is keyed by code strings such as "01", "02A" or "DNOM". Most
' methods follow one pattern. If the concept was captured, a nonzero Cap1 is a day count that is
' copied into a companion entry and multiplied by SueldoDiario; otherwise Cap2 or Cap3 is taken as
' a fixed amount. If it was not captured, the day count is pulled back from the companion entry
' and priced the same way. Absence-type concepts are negated so they deduct, and several methods
' add their Total into the running "PGR1" entry, so call order and repeat calls change shared
' totals. Any exception is shown in a message box, leaving the entries as far as they were
' updated.
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa.Calculo_SBC

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO


#Region "DECLARACION DE VARIABLES"
    Dim OPERACION As String
#End Region

#Region "BEGIN FORMULAS"

    ''' <summary>
    ''' Prices the base salary concept "01". When captured, Cap1 is days worked and is written to
    ''' "DNOM" so later formulas see the same count; otherwise Cap2 is a fixed amount, and 0 if both
    ''' are zero. When not captured, the day count comes from "DNOM" or "DVIG" and is priced either
    ''' through the worker's vigencia calculation or by daily wage, e.g. SueldoDiario 400 and 15
    ''' days give 6000.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'base 30 dias
        Try
            Dim vTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vP As CLS_PERIODO = mPERIODO

            If vC("01").Capturado Then
                If vC("01").Cap1 <> 0 Then
                    ' Overwrites "DNOM" rather than adding to it, so p_02_SeptimoDia must run
                    ' after this method for its += on "DNOM" to survive.
                    vC("DNOM").Total = vC("01").Cap1
                    vC("01").Total = vTR.SueldoDiario * vC("01").Cap1
                Else
                    If vC("01").Cap2 <> 0 Then
                        vC("01").Total = vC("01").Cap2
                    Else
                        vC("01").Total = 0.0
                    End If
                End If
            Else
                ' Only the exact text "NO" selects "DNOM"; any other setting takes the day count
                ' from "DVIG".
                If gPARAMS02.PagoVigencia = "NO" Then
                    vC("01").Cap1 = vC("DNOM").Total
                Else
                    vC("01").Cap1 = vC("DVIG").Total
                End If

                ' The kardex is loaded immediately before the check and the vigencia calculation
                ' below, which run against the worker object in that order.
                mTRABAJADOR.LoadKardexBasico()       ' Cargar KardexBasico pr Sueldos diferenciada
                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) Then            ' valida que se realice calculo por periodo de movimientos

                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                    ' In this branch the total is whatever the previous call left in
                    ' vig_sueldo_diario; Cap1 keeps the day count set above but is not used for
                    ' the amount.
                    vC("01").Total = mTRABAJADOR.vig_sueldo_diario
                Else
                    ' Example: SueldoDiario 350 and Cap1 of 15 days give a Total of 5250.
                    vC("01").Total = vTR.SueldoDiario * vC("01").Cap1
                End If
            End If

            ' With Exento fixed at zero, the whole Total is reported as Gravado; the same closing
            ' pair appears in every method below.
            vC("01").Exento = 0.0
            vC("01").Gravado = vC("01").Total - vC("01").Exento
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Prices concept "02" only for periods whose Categoria starts with "S". For any other category
    ''' Total is reset to 0 but Exento and Gravado are left with their previous values, because
    ''' those two assignments sit inside the category check.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'base 30 dias
        Try
            Dim vP As CLS_PERIODO = mPERIODO
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02")

            ' Reset first, so a non-"S" period or a captured entry with all caps zero ends with
            ' Total 0.
            C.Total = 0.0
            If Mid(vP.Categoria, 1, 1) = "S" Then

                If C.Capturado Then
                    If C.Cap1 <> 0 Then
                        'GUARDAR VALORES PARA MOVIMIENTOS AFIL
                        C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to "DNOM" instead of replacing it, so the day count set by
                        ' p_01_Sueldo grows by these days; "SEPD" is overwritten with the same
                        ' count.
                        mCONCEPTOS("DNOM").Total += C.Cap1
                        mCONCEPTOS("SEPD").Total = C.Cap1
                    Else
                        If C.Cap2 <> 0 Then
                            C.Total = C.Cap2
                        Else
                            If C.Cap3 <> 0 Then
                                C.Total = C.Cap3
                            Else
                                C.Total = 0.0
                            End If
                        End If
                    End If
                Else


                    ' The two settings read different fields of "SEPD": Cap1 when PagoVigencia is
                    ' "NO", Total otherwise.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        C.Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        C.Cap1 = mCONCEPTOS("SEPD").Total
                    End If


                    mTRABAJADOR.LoadKardexBasico()
                    If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) Then            ' valida que se realice calculo por periodo de movimientos

                        ' This is one sixth of the concept 01 Total. For example, a concept 01
                        ' Total of 6000 gives 1000.
                        C.Total = mCONCEPTOS("01").Total / 6
                        ' The jump skips the daily-wage formula so the vigencia result is not
                        ' overwritten.
                        GoTo Calcula
                    End If

                    ' Uses "DVIG".Total, not the Cap1 just set, as the multiplier. Example:
                    ' SueldoDiario 600 and a "DVIG" total of 14 give 600 / 6 * 14 = 1400.
                    C.Total = mTRABAJADOR.SueldoDiario / 6 * mCONCEPTOS("DVIG").Total
Calcula:
                End If
                mCONCEPTOS("02").Exento = 0.0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Deducts unjustified absences under "02A", with "DIASF" as the day count. Example: 2 days at
    ''' SueldoDiario 500 give -1000. Captured Cap2 or Cap3 amounts are taken as entered, without the
    ''' sign flip, so a deduction must be typed as a negative figure.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02A")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                ' Cap1 is refreshed from "DIASF" so the entry shows the same day count that priced
                ' it.
                C.Cap1 = mCONCEPTOS("DIASF").Total
                C.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern for "02B", with "DINCAP" as the companion day count; 3 days at 400
    ''' give -1200.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02B")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DINCAP").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                ' Only the uncaptured path reads "DINCAP"; the captured path writes it when Cap1
                ' is nonzero.
                C.Cap1 = mCONCEPTOS("DINCAP").Total
                C.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern for "02C", with "DIASM" as the companion day count, so the days are
    ''' removed from pay at the full daily wage.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02C")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                ' The amount is recomputed on each call from "DIASM", so repeated calls give the
                ' same result.
                C.Cap1 = mCONCEPTOS("DIASM").Total
                C.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern for "02D", with "DIAST" as the companion day count.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02D")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1

                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                C.Cap1 = mCONCEPTOS("DIAST").Total
                C.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern for "02E", with "DIASO" as the companion day count.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02E")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1

                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                C.Cap1 = mCONCEPTOS("DIASO").Total
                C.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern for "02F", with "DIASP" as the companion day count; e.g. 1 day at 450
    ''' gives -450.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02F")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1

                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                C.Cap1 = mCONCEPTOS("DIASP").Total
                C.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern for "02G", with "DIASR" as the companion count. The count is
    ''' multiplied by the full SueldoDiario like a whole day, so "DIASR" must already be expressed
    ''' in days.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02G")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1

                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                C.Cap1 = mCONCEPTOS("DIASR").Total
                C.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1

            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern for "02H", with "DIASS" as the companion day count.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02H")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1

                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                C.Cap1 = mCONCEPTOS("DIASS").Total
                C.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1

            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for "02I" with "DIASC", but without the sign flip, so these days add pay: 2
    ''' days at 500 give +1000.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02I")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASC").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario

                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                C.Cap1 = mCONCEPTOS("DIASC").Total
                C.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario

            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Positive-amount version of the pattern for "02J", with "DIASX" as the day count.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02J")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASX").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                C.Cap1 = mCONCEPTOS("DIASX").Total
                C.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario
            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Also writes concept "02J", so whichever of the two "02J" methods runs last decides its
    ''' Total. Here a captured Cap1 is taken as an amount, not days, and the result is also added to
    ''' "PGR1".
    ''' </summary>
    Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'base 30 dias
        Try
            Dim vC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim C As CLS_TRABAJADORc = mTRABAJADOR
            If vC("02J").Capturado Then
                vC("02J").Total = vC("02J").Cap1
            Else
                vC("02J").Cap1 = vC("DIASX").Total
                vC("02J").Total = vC("DIASX").Total * C.SueldoDiario
            End If

            ' "PGR1" accumulates with +=, so each call adds this Total again; calling the method
            ' twice counts it twice.
            vC("PGR1").Total += vC("02J").Total
            vC("02J").Exento = 0.0
            vC("02J").Gravado = vC("02J").Total - vC("02J").Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry sets Total, from Cap1. Otherwise Total keeps whatever value it already
    ''' held, and that value is still added to "PGR1".
    ''' </summary>
    Public Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'base 30 dias
        Try
            Dim vC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vC("02K").Capturado Then
                vC("02K").Total = vC("02K").Cap1
            End If
            vC("PGR1").Total += vC("02K").Total
            vC("02K").Exento = 0.0
            vC("02K").Gravado = vC("02K").Total - vC("02K").Exento
        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern for "02L", with "DIASJ" as the companion day count.
    ''' </summary>
    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02L")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    mCONCEPTOS("DIASJ").Total = C.Cap1
                    C.Total = C.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If C.Cap2 <> 0 Then
                        C.Total = C.Cap2
                    Else
                        If C.Cap3 <> 0 Then
                            C.Total = C.Cap3
                        Else
                            C.Total = 0.0
                        End If
                    End If
                End If
            Else
                C.Cap1 = mCONCEPTOS("DIASJ").Total
                C.Total = mCONCEPTOS("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 is an amount, not days, and there is no Cap2 or Cap3 fallback. When not
    ''' captured, "DPXP" days are paid positively at SueldoDiario, e.g. 5 days at 400 give 2000.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("02P")
            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                Else
                    C.Total = 0.0
                End If
            Else
                C.Cap1 = mCONCEPTOS("DPXP").Total
                C.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            C.Exento = 0.0
            C.Gravado = C.Total - C.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3 as the amount. If all
    ''' three are zero, Total is not reset and its existing value is added to "PGR1".
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vC("03").Cap1 <> 0 Then
                vC("03").Total = vC("03").Cap1
            Else
                If vC("03").Cap2 <> 0 Then
                    vC("03").Total = vC("03").Cap2
                Else

                    If vC("03").Cap3 <> 0 Then
                        vC("03").Total = vC("03").Cap3
                    End If
                End If
            End If
            ' Total del PGR1
            vC("PGR1").Total += vC("03").Total
            vC("03").Exento = 0.0
            vC("03").Gravado = vC("03").Total - vC("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is a count multiplied by the gPARAMS02.CuartosExtras rate, and Cap2 is added
    ''' on top. Example: 3 units at 50 plus Cap2 of 20 give 170.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vC("04").Capturado Then
                If vC("04").Cap1 <> 0 Then
                    vC("04").Total = vC("04").Cap1 * gPARAMS02.CuartosExtras
                End If
                ' When Cap1 is zero, Total is not reset first, so Cap2 is added to whatever Total
                ' already held.
                vC("04").Total += vC("04").Cap2
            End If
            ' Total del PGR1
            vC("PGR1").Total += vC("04").Total
            vC("04").Exento = 0.0
            vC("04").Gravado = vC("04").Total - vC("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        Finally
        End Try

    End Function

#End Region


End Class
