' Computes deduction and day-count concepts for one worker and one period, writing each result
' into the Total field of an entry fetched from the concept collection by its code. Simple
' deductions copy a captured amount (Cap1, or the first nonzero of Cap1 to Cap3). The housing
' insurance routine also depends on concept 56 and on an annual accumulated amount. The adjustment
' and rounding routines move the fractional part of the net pay into a deduction, so they read
' TOTA or CHEQ and DEDU and need those computed first. The day routines count matching rows in
' global DataTables over a date window, and every routine shows any exception in a message box
' instead of propagating it.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_RSA : Implements I_FORMULARIO

#Region "VARIABLES Y PROPIEDADES DE LA CLASE"





#End Region

#Region "PROCEDIMIENTOS INTERNOS DE LA CLASE"

#End Region

#Region "PROCEDIMIENTOS GENERALES DE LA CLASE"

'=========================================================================================================================================================
'=============================================== INICIO DE TODOS LOS CONCEPTOS ++++=======================================================================
'=========================================================================================================================================================

''----------------------------------------------------------------------------------------------------------------------------------------------------------
''------ INICIO DEDUCCIONES AUTOMATICAS ------------------------------------------------------------------------------------------------------------------------
''----------------------------------------------------------------------------------------------------------------------------------------------------------

Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    ' Total takes the first nonzero of Cap1, Cap2 and Cap3, in that order; for example Cap1 = 0,
    ' Cap2 = 120, Cap3 = 80 gives 120. When all three are zero no branch runs, and Total keeps
    ' whatever value it already held.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

    Try

        pCONCEPTOS = mCONCEPTOS

        If pCONCEPTOS("65").Cap1 <> 0 Then
            pCONCEPTOS("65").Total = pCONCEPTOS("65").Cap1
        ElseIf pCONCEPTOS("65").Cap2 <> 0 Then
            pCONCEPTOS("65").Total = pCONCEPTOS("65").Cap2
        ElseIf pCONCEPTOS("65").Cap3 <> 0 Then
            pCONCEPTOS("65").Total = pCONCEPTOS("65").Cap3
        End If

    Catch ex As Exception
        ' Any exception raised while reading or writing the concept is shown to the user and not
        ' rethrown, so the caller carries on with the next concept; the other routines in this
        ' class handle errors the same way.
        MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
    End Try

End Function

''*************************************************************************************

Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
    ' Acts only when concept 65A is marked Capturado; then Total is Cap1, or 0 when Cap1 is 0.
    ' Unlike d_65, an uncaptured concept is left untouched, and Cap2 and Cap3 are ignored.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

    Try
        pCONCEPTOS = mCONCEPTOS

        If pCONCEPTOS("65A").Capturado Then

            If pCONCEPTOS("65A").Cap1 <> 0 Then
                pCONCEPTOS("65A").Total = pCONCEPTOS("65A").Cap1
            Else
                pCONCEPTOS("65A").Total = 0
            End If

        End If

    Catch ex As Exception
        MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
    End Try
End Function

''************************************************************************************

Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    ' Total is Cap1 days valued at the worker's daily wage plus the fixed amount in Cap2; for
    ' example Cap1 = 2, SueldoDiario = 350 and Cap2 = 40 give 2 × 350 + 40 = 740. No capture flag
    ' is checked, so the formula runs on every call and yields 0 when both captures are 0.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

    Try
        pCONCEPTOS = mCONCEPTOS

        pCONCEPTOS("65B").Total = (pCONCEPTOS("65B").Cap1 * mTRABAJADOR.SueldoDiario) + pCONCEPTOS("65B").Cap2

    Catch ex As Exception
        MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
    End Try
End Function


''*************************************************************************************

Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' Straight copy of the captured amount with no capture check, so whatever Cap1 holds,
    ' including 0, overwrites the previous Total; 65E, 69, 73, 85 and 86 below follow the same
    ' pattern.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try
        pCONCEPTOS = mCONCEPTOS

        pCONCEPTOS("65C").Total = pCONCEPTOS("65C").Cap1

    Catch ex As Exception
        MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
    End Try

End Function

''*************************************************************************************

Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try

        pCONCEPTOS = mCONCEPTOS

        pCONCEPTOS("65E").Total = pCONCEPTOS("65E").Cap1

    Catch ex As Exception
        MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
    End Try

End Function

''*************************************************************************************

Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

    ' Everything depends on concept 56 having a nonzero Total, so 56 must be calculated before
    ' this routine runs; when it is 0, the outer Else forces Total of 66 to 0.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim pANUALES As CLS_COLLECTION_CONCEPTOS
    Dim pPERIODO As CLS_PERIODO
    Dim pTRABAJADOR As CLS_TRABAJADORc
    Try
        pTRABAJADOR = mTRABAJADOR
        pPERIODO = mPERIODO
        pCONCEPTOS = mCONCEPTOS
        pANUALES = mANUALES

        If pCONCEPTOS("56").Total <> 0 Then

            ' A captured value wins: Total is the first nonzero of Cap1 to Cap3. The final Else
            ' assigns Cap1, which is 0 at that point, so a capture of all zeros sets Total to 0
            ' instead of falling back to the automatic amount.
            If pCONCEPTOS("66").Capturado Then
                If pCONCEPTOS("66").Cap1 <> 0 Then
                    pCONCEPTOS("66").Total = pCONCEPTOS("66").Cap1
                ElseIf pCONCEPTOS("66").Cap2 <> 0 Then
                    pCONCEPTOS("66").Total = pCONCEPTOS("66").Cap2
                ElseIf pCONCEPTOS("66").Cap3 <> 0 Then
                    pCONCEPTOS("66").Total = pCONCEPTOS("66").Cap3
                Else
                    pCONCEPTOS("66").Total = pCONCEPTOS("66").Cap1
                End If
            Else

                ' Automatic mode compares the amount already accumulated for 66 in the annual
                ' collection with the policy amount in gPARAMS02; once the accumulation reaches or
                ' passes the policy, the Else sets Total to 0 and nothing more is charged.
                If pANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    ' IsBimestreFin is tested first, so a period flagged as both end and start of
                    ' a block charges only the remainder. At the end of a block, and in ordinary
                    ' periods, the charge is the missing part: policy 15 with 10 accumulated gives
                    ' 5.
                    If pPERIODO.IsBimestreFin Then
                        pCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - pANUALES("66").AcumuladoBimestral
                    ElseIf pPERIODO.IsBimestreInicio Then
                        pCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        pCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - pANUALES("66").AcumuladoBimestral
                    End If
                Else
                    pCONCEPTOS("66").Total = 0
                End If
            End If
        Else
            pCONCEPTOS("66").Total = 0
        End If

    Catch ex As Exception
        MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
    End Try

End Function


''****************************************************************************************

Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try

        pCONCEPTOS = mCONCEPTOS

        pCONCEPTOS("69").Total = pCONCEPTOS("69").Cap1
    Catch ex As Exception
        MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
    End Try
End Function

''****************************************************************************************

Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try

        pCONCEPTOS = mCONCEPTOS

        pCONCEPTOS("73").Total = pCONCEPTOS("73").Cap1

    Catch ex As Exception
        MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
    End Try

End Function

''****************************************************************************************

Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try

        pCONCEPTOS = mCONCEPTOS

        pCONCEPTOS("85").Total = pCONCEPTOS("85").Cap1
    Catch ex As Exception
        MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
    End Try
End Function

''****************************************************************************************

Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Try

        pCONCEPTOS = mCONCEPTOS

        pCONCEPTOS("86").Total = pCONCEPTOS("86").Cap1
    Catch ex As Exception
        MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
    End Try
End Function

''****************************************************************************************

Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' Splits the net pay into a whole amount and a fractional remainder. The net is TOTA when
    ' TipoPago, after trimming and upper-casing, equals EFECTIVO, and CHEQ for any other value;
    ' the worker's AJUSTE_anterior is added before splitting.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim ua As Integer
    Try
        pCONCEPTOS = mCONCEPTOS

        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
            ' Decimal.Truncate drops the fraction toward zero, and the result is stored in the
            ' Integer ua. Example: TOTA 1234.75 plus AJUSTE_anterior 0.40 is 1235.15, so ua =
            ' 1235. A negative sum such as -5.30 truncates to -5.
            ua = Decimal.Truncate(pCONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
            ' AJUS must be taken from TOTA before the next line overwrites it. In the example it
            ' gets 1235.15 - 1235 = 0.15, and that amount is then added to DEDU; for -5.30 it
            ' would be -0.30, lowering DEDU.
            pCONCEPTOS("AJUS").Total = pCONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - ua
            pCONCEPTOS("TOTA").Total = ua
            pCONCEPTOS("DEDU").Total = pCONCEPTOS("DEDU").Total + pCONCEPTOS("AJUS").Total

        Else
            ' Same split applied to CHEQ for non-cash payment, with the same ordering requirement:
            ' AJUS first, then CHEQ replaced by the whole part, then DEDU increased by AJUS.
            ua = Decimal.Truncate(pCONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
            pCONCEPTOS("AJUS").Total = pCONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - ua
            pCONCEPTOS("CHEQ").Total = ua
            pCONCEPTOS("DEDU").Total = pCONCEPTOS("DEDU").Total + pCONCEPTOS("AJUS").Total
        End If

    Catch ex As Exception
        MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
    End Try
End Function

''****************************************************************************************

Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim ua As Double
    Dim pPERIODO As CLS_PERIODO
    Dim pTRABAJADOR As CLS_TRABAJADORc
    Try
        pCONCEPTOS = mCONCEPTOS
        pTRABAJADOR = mTRABAJADOR
        pPERIODO = mPERIODO

        ' A captured amount of exactly 0.01 produces a Total of 0. Every other Cap1, including 0,
        ' is copied unchanged, and the test is exact equality, not a range.
        pCONCEPTOS("99").Total = IIf(pCONCEPTOS("99").Cap1 = 0.01, 0, pCONCEPTOS("99").Cap1)

    Catch ex As Exception
        MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
    End Try
End Function

''****************************************************************************************

Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    ' Rounds the net to a whole amount and books the difference as the REDO deduction. TOTA is
    ' used when TipoPago is EFECTIVO, and CHEQ otherwise.
    Dim ua, Diferencia As Double
    Try
        pCONCEPTOS = mCONCEPTOS

        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

            ' Math.Round without a rounding mode sends midpoints to the nearest even integer:
            ' 1234.50 becomes 1234, but 1235.50 becomes 1236.
            ua = Math.Round(pCONCEPTOS("TOTA").Total, 0)
            ' Diferencia is positive when the net was rounded down and negative when it was
            ' rounded up. For example, 1234.60 rounds to 1235, giving -0.40, which lowers DEDU by
            ' 0.40.
            Diferencia = pCONCEPTOS("TOTA").Total - ua
            ' Rounding to two places strips any sub-cent residue left by the subtraction, so REDO
            ' holds a clean cents amount.
            Diferencia = Math.Round(Diferencia, 2)
            pCONCEPTOS("REDO").Total = Diferencia

            ' TOTA is replaced only after the difference has been computed from it. Doing this
            ' earlier would make Diferencia always zero.
            pCONCEPTOS("TOTA").Total = ua
            pCONCEPTOS("DEDU").Total = pCONCEPTOS("DEDU").Total + pCONCEPTOS("REDO").Total

        Else
            ' Same rounding for non-cash payment, applied to CHEQ, with REDO added to DEDU in the
            ' same way.
            ua = Math.Round(pCONCEPTOS("CHEQ").Total, 0)
            Diferencia = pCONCEPTOS("CHEQ").Total - ua
            Diferencia = Math.Round(Diferencia, 2)
            pCONCEPTOS("REDO").Total = Diferencia

            pCONCEPTOS("CHEQ").Total = ua
            pCONCEPTOS("DEDU").Total = pCONCEPTOS("DEDU").Total + pCONCEPTOS("REDO").Total

        End If

    Catch ex As Exception
        MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
    End Try
End Function

''----------------------------------------------------------------------------------------------------------------------------------------------------------
''------ CONCEPTOS NO COOMUNES ------------------------------------------------------------------------------------------------------------------------
''----------------------------------------------------------------------------------------------------------------------------------------------------------

'*****************************************************************************************
Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' A Capturado concept overrides everything, and its Cap1 is copied to Total. Otherwise days
    ' are counted automatically only when gPARAMS02.PagoVigencia is NO; for any other setting
    ' neither Cap1 nor Total is touched.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim pFechaFinal As Date, pFechaInicial As Date
    Dim pDIAS As Integer
    Dim pPERIODO As CLS_PERIODO
    Dim fFiltro As String
    Dim TRegistros As DataRow()
    Dim pTRABAJADOR As CLS_TRABAJADORc
    Try
        pTRABAJADOR = mTRABAJADOR
        pCONCEPTOS = mCONCEPTOS
        pPERIODO = mPERIODO
        pDIAS = 0
        If pCONCEPTOS("DIASF").Capturado Then
            pCONCEPTOS("DIASF").Total = pCONCEPTOS("DIASF").Cap1
        ElseIf gPARAMS02.PagoVigencia = "NO" Then

            ' When TipoCorteAusentismo is A, the window uses the period's cut-off dates; any other
            ' value uses the period's own start and end dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                pFechaInicial = pPERIODO.FechaCorteInicial
                pFechaFinal = pPERIODO.FechaCorteFinal
            Else
                pFechaInicial = pPERIODO.FechaInicial
                pFechaFinal = pPERIODO.FechaFinal
            End If

            ' If the worker's last movement date falls inside the window, counting starts there,
            ' so rows dated before that movement are excluded. A date outside the window leaves
            ' the start unchanged.
            If pTRABAJADOR.FechaUltimoMov >= pFechaInicial And pTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                pFechaInicial = pTRABAJADOR.FechaUltimoMov
            End If

            ' DataTable.Select filter. The worker key is trimmed and its single quotes are doubled
            ' so it stays a valid string literal. Rows must have fha194 inside the window, with
            ' dates written as dd/MM/yyyy text, and tipo F.
            fFiltro = "(cve146='" & pTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and " &
                      "(fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') and " &
                      "(tipo ='F')"

            TRegistros = gdtFALTAS.Select(fFiltro)
            ' Each matching row counts as one day, so two rows for the same date count as two
            ' days, and no rows gives 0.
            pDIAS = TRegistros.Length

            ' For ClaveTipoNomina 1 the count is capped at 6; for example, 8 matching rows give 6.
            ' Other payroll types keep the raw count.
            If pTRABAJADOR.ClaveTipoNomina.Trim() = "1" And pDIAS > 6 Then
                pDIAS = 6
            End If

            ' The count is written to both Cap1 and Total, so any later reader of Cap1 sees the
            ' computed days just as it would a captured value.
            pCONCEPTOS("DIASF").Cap1 = pDIAS
            pCONCEPTOS("DIASF").Total = pDIAS

        End If

    Catch ex As Exception
        MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
    End Try
End Function


'*****************************************************************************************
Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' Same counting scheme as DIASF, but it reads gdtAUSENTISMOSc and counts tipo PP rows. It has
    ' no PagoVigencia check, so counting runs whenever the concept is not captured, and it has no
    ' cap of 6 days for ClaveTipoNomina 1.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim pFechaFinal As Date, pFechaInicial As Date
    Dim pDIAS As Integer
    Dim pPERIODO As CLS_PERIODO
    Dim fFiltro As String
    Dim TRegistros As DataRow()
    Dim pTRABAJADOR As CLS_TRABAJADORc
    Try
        pTRABAJADOR = mTRABAJADOR
        pCONCEPTOS = mCONCEPTOS
        pPERIODO = mPERIODO
        pDIAS = 0
        If pCONCEPTOS("DPXP").Capturado Then
            pCONCEPTOS("DPXP").Total = pCONCEPTOS("DPXP").Cap1
        Else
            ' The window is still chosen by TipoCorteAusentismo, and it is still moved to
            ' FechaUltimoMov when that date falls inside it.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                pFechaInicial = pPERIODO.FechaCorteInicial
                pFechaFinal = pPERIODO.FechaCorteFinal
            Else
                pFechaInicial = pPERIODO.FechaInicial
                pFechaFinal = pPERIODO.FechaFinal
            End If

            If pTRABAJADOR.FechaUltimoMov >= pFechaInicial And pTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                pFechaInicial = pTRABAJADOR.FechaUltimoMov
            End If

            fFiltro = "(cve146='" & pTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and " &
                      "(fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') and " &
                      "(tipo ='PP')"
            TRegistros = gdtAUSENTISMOSc.Select(fFiltro)
            pDIAS = TRegistros.Length
            pCONCEPTOS("DPXP").Cap1 = pDIAS
            pCONCEPTOS("DPXP").Total = pDIAS
        End If
    Catch ex As Exception
        MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
    End Try
End Function


''****************************************************************************************
Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim pFechaFinal As Date, pFechaInicial As Date
    Dim pDIAS As Integer
    Dim pPERIODO As CLS_PERIODO
    Dim fFiltro As String
    Dim TRegistros As DataRow()
    Dim pTRABAJADOR As CLS_TRABAJADORc
    Try
        pTRABAJADOR = mTRABAJADOR
        pCONCEPTOS = mCONCEPTOS
        pPERIODO = mPERIODO
        pDIAS = 0

        If pCONCEPTOS("DINCAP").Capturado Then
            pCONCEPTOS("DINCAP").Total = pCONCEPTOS("DINCAP").Cap1
        ElseIf gPARAMS02.PagoVigencia = "NO" Then

            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                pFechaInicial = pPERIODO.FechaCorteInicial
                pFechaFinal = pPERIODO.FechaCorteFinal
            Else
                pFechaInicial = pPERIODO.FechaInicial
                pFechaFinal = pPERIODO.FechaFinal
            End If

            If pTRABAJADOR.FechaUltimoMov >= pFechaInicial And pTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                pFechaInicial = pTRABAJADOR.FechaUltimoMov
            End If

            fFiltro = "(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and " &
                      "(FECHA>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') and " &
                      "(tipo ='I')"

            TRegistros = gdtINCAPACIDADES.Select(fFiltro)
            pDIAS = TRegistros.Length

            ' Same cap as the absence routines: at most 6 days for ClaveTipoNomina 1.
            If pTRABAJADOR.ClaveTipoNomina.Trim() = "1" And pDIAS > 6 Then
                pDIAS = 6
            End If

            pCONCEPTOS("DINCAP").Cap1 = pDIAS
            pCONCEPTOS("DINCAP").Total = pDIAS
        End If
    Catch ex As Exception
        MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
    End Try
End Function
''****************************************************************************************
Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                              ByVal mPERIODO As CLS_PERIODO,
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' Identical to DINCAP, including the PagoVigencia gate, TipoCorteIncapacidades and the 6-day
    ' cap, except that tipo M rows are counted into DIASM.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim pFechaFinal As Date, pFechaInicial As Date
    Dim pDIAS As Integer
    Dim pPERIODO As CLS_PERIODO
    Dim fFiltro As String
    Dim TRegistros As DataRow()
    Dim pTRABAJADOR As CLS_TRABAJADORc
    Try
        pTRABAJADOR = mTRABAJADOR
        pCONCEPTOS = mCONCEPTOS
        pPERIODO = mPERIODO
        pDIAS = 0
        If pCONCEPTOS("DIASM").Capturado Then
            pCONCEPTOS("DIASM").Total = pCONCEPTOS("DIASM").Cap1

        ElseIf gPARAMS02.PagoVigencia = "NO" Then

            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                pFechaInicial = pPERIODO.FechaCorteInicial
                pFechaFinal = pPERIODO.FechaCorteFinal
            Else
                pFechaInicial = pPERIODO.FechaInicial
                pFechaFinal = pPERIODO.FechaFinal
            End If

            If pTRABAJADOR.FechaUltimoMov >= pFechaInicial And pTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                pFechaInicial = pTRABAJADOR.FechaUltimoMov
            End If

            fFiltro = "(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and " &
                      "(FECHA>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') and " &
                      "(tipo ='M')"

            TRegistros = gdtINCAPACIDADES.Select(fFiltro)
            pDIAS = TRegistros.Length

            If pTRABAJADOR.ClaveTipoNomina.Trim() = "1" And pDIAS > 6 Then
                pDIAS = 6
            End If

            pCONCEPTOS("DIASM").Cap1 = pDIAS
            pCONCEPTOS("DIASM").Total = pDIAS

        End If
    Catch ex As Exception
        MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
    End Try
End Function

''****************************************************************************************
Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' Identical to DINCAP, except that tipo T rows are counted into DIAST.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim pFechaFinal As Date, pFechaInicial As Date
    Dim pDIAS As Integer
    Dim pPERIODO As CLS_PERIODO
    Dim fFiltro As String
    Dim TRegistros As DataRow()
    Dim pTRABAJADOR As CLS_TRABAJADORc
    Try
        pTRABAJADOR = mTRABAJADOR
        pCONCEPTOS = mCONCEPTOS
        pPERIODO = mPERIODO
        pDIAS = 0

        If pCONCEPTOS("DIAST").Capturado Then
            pCONCEPTOS("DIAST").Total = pCONCEPTOS("DIAST").Cap1
        ElseIf gPARAMS02.PagoVigencia = "NO" Then

            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                pFechaInicial = pPERIODO.FechaCorteInicial
                pFechaFinal = pPERIODO.FechaCorteFinal
            Else
                pFechaInicial = pPERIODO.FechaInicial
                pFechaFinal = pPERIODO.FechaFinal
            End If

            If pTRABAJADOR.FechaUltimoMov >= pFechaInicial And pTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                pFechaInicial = pTRABAJADOR.FechaUltimoMov
            End If

            fFiltro = "(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and " &
                      "(FECHA>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') and " &
                      "(tipo ='T')"

            TRegistros = gdtINCAPACIDADES.Select(fFiltro)
            pDIAS = TRegistros.Length

            If pTRABAJADOR.ClaveTipoNomina.Trim() = "1" And pDIAS > 6 Then
                pDIAS = 6
            End If

            pCONCEPTOS("DIAST").Cap1 = pDIAS
            pCONCEPTOS("DIAST").Total = pDIAS
        End If
    Catch ex As Exception
        MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
    End Try

End Function


''****************************************************************************************
Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' Same as DIASF: it reads gdtFALTAS with the window chosen by TipoCorteAusentismo and caps the
    ' count at 6 for ClaveTipoNomina 1, but it counts tipo O rows into DIASO.
    Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim pFechaFinal As Date, pFechaInicial As Date
    Dim pDIAS As Integer
    Dim pPERIODO As CLS_PERIODO
    Dim fFiltro As String
    Dim TRegistros As DataRow()
    Dim pTRABAJADOR As CLS_TRABAJADORc
    Try
        pTRABAJADOR = mTRABAJADOR
        pCONCEPTOS = mCONCEPTOS
        pPERIODO = mPERIODO
        pDIAS = 0

        If pCONCEPTOS("DIASO").Capturado Then
            pCONCEPTOS("DIASO").Total = pCONCEPTOS("DIASO").Cap1

        ElseIf gPARAMS02.PagoVigencia = "NO" Then

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                pFechaInicial = pPERIODO.FechaCorteInicial
                pFechaFinal = pPERIODO.FechaCorteFinal
            Else
                pFechaInicial = pPERIODO.FechaInicial
                pFechaFinal = pPERIODO.FechaFinal
            End If

            If pTRABAJADOR.FechaUltimoMov >= pFechaInicial And pTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                pFechaInicial = pTRABAJADOR.FechaUltimoMov
            End If

            fFiltro = "(cve146='" & pTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and " &
                      "(fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') and " &
                      "(tipo ='O')"

            TRegistros = gdtFALTAS.Select(fFiltro)
            pDIAS = TRegistros.Length

            If pTRABAJADOR.ClaveTipoNomina.Trim() = "1" And pDIAS > 6 Then
                pDIAS = 6
            End If

            pCONCEPTOS("DIASO").Cap1 = pDIAS
            pCONCEPTOS("DIASO").Total = pDIAS
        End If

    Catch ex As Exception
        ' The message names this routine so the user can tell which concept failed. Cap1 and Total
        ' keep whatever was written to them before the exception.
        MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
    End Try
End Function

#End Region

End Class
