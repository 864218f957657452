' Computes a set of worker concepts for one period by reading and writing entries of a concept
' collection keyed by code, where a captured entry (Capturado with Cap1 to Cap3) usually replaces
' the calculated amount. The methods share state only through these collections. Several add their
' result to the PGR1 accumulator, the savings-fund method adds to EXEN, and some copy or use other
' concepts: 41A fills 53E, 41C fills 40B, 42 reduces 13, and 44Z sums 44, 44A and 28 and then
' clears them. Because of these links, 13 must be calculated before 42, and 44, 44A and 28 before
' 44Z. Each method should run once per pass, since the accumulators are increased with +=. No
' method returns a value; an exception is shown in a message box and the method stops, keeping
' whatever it had already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    '**********************************************************************************************************
    '41A I
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pTRABAJ As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO

        Try

            pCONCEPTOS = mCONCEPTOS
            pTRABAJ = mTRABAJADOR
            pPERIODO = mPERIODO

            With pCONCEPTOS

                ' A captured 41A takes Cap2 when it is non-zero and falls back to Cap1 otherwise.
                ' When 41A is not captured, its Total keeps whatever value it already had.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                'CECROS 65,64
                If pTRABAJ.ClaveCompania.Trim = "012" And pPERIODO.IsMesFin Then
                    ' Characters 5 to 7 of the trimmed position key pick the month-end bonus; e.g.
                    ' "ABCD605X" gives "605" and adds 100. A key shorter than five characters
                    ' yields an empty string and no bonus. The three code groups do not overlap,
                    ' so at most one bonus is added.
                    If Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "605" Or Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "615" Or Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total = .Item("41A").Total + 100
                    End If

                    If Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "610" Or Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total = .Item("41A").Total + 150
                    End If

                    If Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "612" Or Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "613" Or Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "616" Or Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "601" Or Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "607" Or Mid(pTRABAJ.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total = .Item("41A").Total + 80
                    End If
                End If

                '53E
                .Item("53E").Total = .Item("41A").Total

                '.............................................................................................................................................

                .Item("PGR1").Total += .Item("41A").Total

                ' 53E and PGR1 above both receive the Total after any bonus. With Exento forced to
                ' 0, Gravado equals Total; e.g. Cap2 200 plus a 100 bonus gives Gravado 300.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            ' Any failure, such as a missing concept key, only shows a message. Fields already
            ' updated keep their new values.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    '41B
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS, pTRABAJ As CLS_TRABAJADORc

        Try

            pCONCEPTOS = mCONCEPTOS
            pTRABAJ = mTRABAJADOR

            With pCONCEPTOS
                ' A capture always wins here and uses Cap1 only.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else

                    '44
                    If pTRABAJ.ClaveCompania.Trim = "005" And pTRABAJ.ClaveSucursal.Trim = "005" Then
                        ' Company 005 with branch 005 copies the captured Cap1 of 40B, not its
                        ' Total. Other workers keep the prior 41B Total, which is still added to
                        ' PGR1 below.
                        .Item("41B").Total = .Item("40B").Cap1
                    End If

                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    '41C
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pTRABAJ As CLS_TRABAJADORc
        Dim loDIFFEC As Double

        Try

            pCONCEPTOS = mCONCEPTOS
            pTRABAJ = mTRABAJADOR

            With pCONCEPTOS
                If .Item("41C").Capturado Then
                    ' The captured value is treated as a number of days times the daily salary;
                    ' e.g. Cap1 2 with SueldoDiario 350 gives 700.
                    .Item("41C").Total = .Item("41C").Cap1 * pTRABAJ.SueldoDiario

                    ' 40B is overwritten to mirror 41C exactly and is made fully taxable.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                    'DIAS FACTOR
                Else
                    ' Only company 002 workers with CategoriaFactor "S", type SNA or SPA, and
                    ' department 304 or 1022 get the automatic premium. Everyone else keeps the
                    ' prior 41C Total, and 40B is left untouched.
                    If pTRABAJ.ClaveCompania.Trim = "002" And pTRABAJ.CategoriaFactor = "S" And ((pTRABAJ.TipoTrabajador.Trim = "SNA") Or (pTRABAJ.TipoTrabajador.Trim = "SPA")) And (((pTRABAJ.ClaveDepartamento.Trim = "304") Or (pTRABAJ.ClaveDepartamento.Trim = "1022"))) Then
                        .Item("41C").Total = pTRABAJ.SueldoDiario
                        ' One day's salary is paid only when DAUS equals DIASO and DIASR is zero.
                        ' For example, DAUS 1 and DIASO 0 give a difference of 1, so 41C and 40B
                        ' become 0.
                        loDIFFEC = .Item("DAUS").Total - .Item("DIASO").Total
                        If (loDIFFEC <> 0) Or (.Item("DIASR").Total <> 0) Then .Item("41C").Total = 0
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If

                ' PGR1 receives the premium whether it was captured or calculated.
                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    '41D
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            pCONCEPTOS = mCONCEPTOS

            With pCONCEPTOS
                ' Without a capture, the existing Total is kept and still added to PGR1.
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    '41E
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            pCONCEPTOS = mCONCEPTOS

            With pCONCEPTOS
                ' Same pattern as 41D: Cap1 when captured, otherwise the prior Total, then fully
                ' taxable.
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim loDIASPAGFA As Double
        Dim loDIASDESC As Double
        Dim loCOMPEJE As Boolean = False
        Dim loDIFFEC As Double
        Dim lsPRIMAVACVIGENTE As String

        Try
            Dim pPERIODO As CLS_PERIODO
            Dim pTRABAJ As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim loSMGZ As Double, loVAC As Double, loTOPE As Double
            Dim loTOTAL As Double, loDIAS As Integer
            Dim loPORC As Double, lsDA As String

            Dim oExtras() As DataRow

            pPERIODO = mPERIODO
            pTRABAJ = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS

            loSMGZ = gPARAMS02.SalarioMinimoZona
            loVAC = pCONCEPTOS.Item("DVAC").Total
            ' In mode "F", vacation days are left out of both the cap base and the days that earn
            ' the fund.
            If MOD_CALCULO = "F" Then loVAC = 0

            ' The cap is computed as a 30-day amount and then turned into a daily rate times the
            ' paid days. For example, SalarioMinimoZona 100 gives 3900 for 30 days, which is 130
            ' per day; with DNOM 15 and the other day concepts 0, the cap is 1950.
            loTOPE = loSMGZ * 30 * 10 * 0.13
            loTOPE = (loTOPE / 30) * (pCONCEPTOS.Item("DNOM").Total + loVAC + pCONCEPTOS.Item("SEPD").Total + pCONCEPTOS.Item("DPEND").Total + pCONCEPTOS.Item("DIASO").Total)

            loDIAS = pPERIODO.Dias

            ' A captured fund uses Cap1, or 0 when Cap1 is zero. The whole captured amount is
            ' exempt, and the cap is not applied on this path.
            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    loTOTAL = mCONCEPTOS.Item("42").Total
                Else
                    loTOTAL = 0
                    mCONCEPTOS.Item("42").Total = loTOTAL
                End If

                ' In mode "F", a concept not flagged IsFiniquito has its capture cleared and
                ' Capturado reset, so the stored capture does not survive into later runs.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    loTOTAL = 0
                    mCONCEPTOS.Item("42").Cap1 = loTOTAL
                    mCONCEPTOS.Item("42").Cap2 = loTOTAL
                    mCONCEPTOS.Item("42").Cap3 = loTOTAL
                    mCONCEPTOS.Item("42").Total = loTOTAL
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                pCONCEPTOS.Item("42").Exento = loTOTAL
                pCONCEPTOS.Item("42").Gravado = pCONCEPTOS.Item("42").Total - pCONCEPTOS.Item("42").Exento
            Else
                ' The department and position lists are matched as comma-wrapped tokens, so the
                ' parameter string needs leading and trailing commas. For example, ",304,1022,"
                ' matches ",304,". A match exits before 42, EX42, EXEN and concept 13 are touched.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & pTRABAJ.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & pTRABAJ.ClavePuesto.Trim & ",") Then Exit Function

                loDIASPAGFA = pCONCEPTOS.Item("DVIG").Total + loVAC + pCONCEPTOS.Item("SEPD").Total + pCONCEPTOS.Item("DPEND").Total
                ' The paid days are DVIG plus vacation, DIASC, DPEND and SEPD, minus the surplus
                ' of DAUS over DIASO. The result is floored at 0; e.g. DVIG 15, DAUS 2 and DIASO 1
                ' give 14 days.
                loDIASDESC = loVAC + pCONCEPTOS.Item("DIASC").Total + pCONCEPTOS.Item("DPEND").Total + pCONCEPTOS.Item("SEPD").Total
                loDIFFEC = pCONCEPTOS.Item("DAUS").Total - pCONCEPTOS.Item("DIASO").Total

                loDIASPAGFA = pCONCEPTOS.Item("DVIG").Total + loDIASDESC - loDIFFEC
                If loDIASPAGFA <= 0 Then loDIASPAGFA = 0

                ' Only the first character of TipoTrabajador chooses the rate: "S" uses
                ' FondoAhorroSp, and anything else uses FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    loPORC = gPARAMS02.FondoAhorroSp
                Else
                    loPORC = gPARAMS02.FondoAhorroCp
                End If

                ' The rate is applied directly as a multiplier; e.g. SueldoDiario 300, 14 days and
                ' a rate of 0.13 give 546.
                loTOTAL = pTRABAJ.SueldoDiario * (loDIASPAGFA) * loPORC

                '08102005 PERSISTENCIA CAPTURA
                pCONCEPTOS.Item("42").Cap1 = loDIASPAGFA

                ' This uncapped Total is temporary, because the capped loTOTAL replaces it below.
                pCONCEPTOS.Item("42").Total = loTOTAL

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    loTOTAL = 0
                    mCONCEPTOS.Item("42").Cap1 = loTOTAL
                    mCONCEPTOS.Item("42").Cap2 = loTOTAL
                    mCONCEPTOS.Item("42").Cap3 = loTOTAL
                    mCONCEPTOS.Item("42").Total = loTOTAL
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' The cap limits only the local total, which is written back to the concept right
                ' after this block; e.g. 546 against a cap of 1950 stays 546.
                If loTOTAL > loTOPE Then loTOTAL = loTOPE
            End If

            ' Both branches end here. The final amount is fully exempt and is also recorded in
            ' EX42 and added to the EXEN accumulator.
            pCONCEPTOS.Item("42").Total = loTOTAL
            pCONCEPTOS.Item("EX42").Total = loTOTAL
            pCONCEPTOS.Item("EXEN").Total += pCONCEPTOS.Item("EX42").Total

            pCONCEPTOS.Item("42").Exento = loTOTAL
            pCONCEPTOS.Item("42").Gravado = pCONCEPTOS.Item("42").Total - pCONCEPTOS.Item("42").Exento
            ' For TipoNomina 6, the fund concepts are zeroed after EXEN has already been
            ' increased, and EXEN is left as it is.
            If pPERIODO.TipoNomina = 6 Then
                pCONCEPTOS.Item("42").Total = 0
                pCONCEPTOS.Item("EX42").Total = 0
                pCONCEPTOS.Item("42").Exento = 0
                pCONCEPTOS.Item("42").Gravado = 0
            End If

            If pTRABAJ.ClaveCompania.Trim = "001" Then

                ' Single quotes in the worker key are doubled so the DataTable.Select filter
                ' string stays valid.
                oExtras = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & pTRABAJ.Clave.Trim.Replace("'", "''") & "'")

                loCOMPEJE = False

                ' Only the first matching extras row is read, and a DBNull flag counts as False.
                ' With Option Strict Off, the Object returned by IIf converts to Boolean.
                If oExtras.Length > 0 Then loCOMPEJE = IIf(IsDBNull(oExtras(0).Item("COMP_EJECUTIVA")) = False, oExtras(0).Item("COMP_EJECUTIVA"), False)

                If loCOMPEJE Then
                    ' Concept 13 is reduced by the final 42 amount, after the cap and any
                    ' TipoNomina 6 zeroing, and only when 13 is positive. For example, 5000 minus
                    ' 546 leaves 4454, all of it taxable.
                    If pCONCEPTOS.Item("13").Total > 0 Then
                        pCONCEPTOS.Item("13").Total -= pCONCEPTOS.Item("42").Total
                        pCONCEPTOS.Item("13").Exento = 0
                        pCONCEPTOS.Item("13").Gravado = pCONCEPTOS.Item("13").Total - pCONCEPTOS.Item("13").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("42A")
                ' The first non-zero of Cap1, Cap2 and Cap3 is used, and 0 when all three are
                ' zero. Without a capture, the prior Total is kept.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                ' Exento and Gravado are both set to 0 whatever the Total is, and nothing is added
                ' to PGR1.
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    '43
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            pCONCEPTOS = mCONCEPTOS

            With pCONCEPTOS
                ' A capture uses Cap1; otherwise the prior Total is added to PGR1 and made fully
                ' taxable.
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    '44
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pCONCEPTO As CLS_CONCEPTO

        Try

            ' The annual collection is assigned here but not read afterwards; the result goes to
            ' mCONCEPTOS.
            pCONCEPTOS = mANUALES
            pCONCEPTO = mCONCEPTOS.Item("44")

            ' The captured value is the first non-zero of Cap1 to Cap3, falling back to 0.
            If pCONCEPTO.Capturado Then
                If pCONCEPTO.Cap1 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap1
                ElseIf pCONCEPTO.Cap2 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap2
                ElseIf pCONCEPTO.Cap3 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap3
                Else
                    pCONCEPTO.Total = 0
                End If
            Else
                ' Without a capture, the Total comes from the balance of saldo "54" when the
                ' collection returns an entry for it. Otherwise the prior Total is kept.
                If Not mSALDOS.Item("54") Is Nothing Then pCONCEPTO.Total = mSALDOS.Item("54").Saldo
            End If
            ' Exento and Gravado are both zeroed, so this amount is neither exempt nor taxable
            ' here.
            pCONCEPTO.Exento = 0
            pCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    '44A
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pCONCEPTO As CLS_CONCEPTO

        Try

            pCONCEPTOS = mANUALES
            pCONCEPTO = mCONCEPTOS.Item("44A")

            If pCONCEPTO.Capturado Then
                If pCONCEPTO.Cap1 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap1
                ElseIf pCONCEPTO.Cap2 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap2
                ElseIf pCONCEPTO.Cap3 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap3
                Else
                    pCONCEPTO.Total = 0
                End If
            Else
                ' Mirrors the worker-side refund above, but reads the balance of saldo "54A".
                If Not mSALDOS.Item("54A") Is Nothing Then pCONCEPTO.Total = mSALDOS.Item("54A").Saldo
            End If

            pCONCEPTO.Exento = 0
            pCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    '43
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim pCONCEPTO As CLS_CONCEPTO

        Try

            ' This method writes the same "43" entry as p_43_ValesGasolina_. Whichever runs later
            ' decides the Total, and only the vouchers method adds to PGR1.
            pCONCEPTO = mCONCEPTOS.Item("43")

            If pCONCEPTO.Capturado Then
                If pCONCEPTO.Cap1 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap1
                ElseIf pCONCEPTO.Cap2 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap2
                ElseIf pCONCEPTO.Cap3 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap3
                Else
                    pCONCEPTO.Total = 0
                End If
            Else
                ' Division binds before subtraction, so this is the annual total of 54 minus half
                ' of 71; e.g. 12000 minus 3000/2 gives 10500. Exento and Gravado are not changed
                ' here.
                pCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '**********************************************************************************************************

    '**********************************************************************************************************
    '43A
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim pCONCEPTO As CLS_CONCEPTO

        Try

            pCONCEPTO = mCONCEPTOS.Item("43A")

            If pCONCEPTO.Capturado Then
                If pCONCEPTO.Cap1 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap1
                ElseIf pCONCEPTO.Cap2 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap2
                ElseIf pCONCEPTO.Cap3 <> 0 Then
                    pCONCEPTO.Total = pCONCEPTO.Cap3
                Else
                    pCONCEPTO.Total = 0
                End If
            Else
                ' The uncaptured amount uses the same 54 and 71 figures as the worker-side
                ' liquidation, so both get the same value.
                pCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2   '24/MARZO/2008


            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    '**********************************************************************************************************

    '*****************************************************************************************************************
    '44Z
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            pCONCEPTOS = mCONCEPTOS

            ' A capture uses the first non-zero of Cap1 to Cap3. If all three are zero, there is
            ' no fallback and the prior Total stays.
            If pCONCEPTOS.Item("44Z").Capturado Then
                If pCONCEPTOS.Item("44Z").Cap1 <> 0 Then
                    pCONCEPTOS.Item("44Z").Total = pCONCEPTOS.Item("44Z").Cap1
                ElseIf pCONCEPTOS.Item("44Z").Cap2 <> 0 Then
                    pCONCEPTOS.Item("44Z").Total = pCONCEPTOS.Item("44Z").Cap2
                ElseIf pCONCEPTOS.Item("44Z").Cap3 <> 0 Then
                    pCONCEPTOS.Item("44Z").Total = pCONCEPTOS.Item("44Z").Cap3
                End If
            Else
                ' Without a capture, the Total is the sum of 44, 44A and 28; e.g. 4000 plus 4000
                ' plus 300 gives 8300.
                pCONCEPTOS.Item("44Z").Total = pCONCEPTOS.Item("44").Total + pCONCEPTOS.Item("44A").Total + pCONCEPTOS.Item("28").Total
            End If

            ' The three source concepts are cleared on both paths, so their amounts appear only
            ' inside 44Z. Running this again before they are recalculated gives 0 on the
            ' uncaptured path.
            pCONCEPTOS.Item("44").Total = 0
            pCONCEPTOS.Item("44A").Total = 0
            pCONCEPTOS.Item("28").Total = 0

            ' The combined amount gets zero exempt and zero taxable.
            pCONCEPTOS.Item("44Z").Exento = 0
            pCONCEPTOS.Item("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
    '*****************************************************************************************************************

End Class
