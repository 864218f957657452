' Computes a series of payroll concepts for one worker and period. Each method reads and writes
' CLS_CONCEPTO entries in the shared concepts collection, keyed by code strings such as "31", "42"
' or "EX42". Each method first honors a manually captured amount (Capturado with Cap1 to Cap3).
' Otherwise it derives Total from day counts held in other concepts and rates in gPARAMS02, then
' splits Total into Exento and Gravado. Results are written into the collection, not returned, so
' the caller must run the methods after the day-count concepts are filled. Any exception is shown
' in a message box and swallowed, leaving the concepts partly updated.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CATALOGOS
Imports LORVAVEX.ESPIRIT.MOD_NOMINAS
Imports System.Data.OleDb

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO


#Region "DEFINICION DE VARIABLES"
    '******             CODIGO DE FORMULAS
#Region "FORMULAS 2012"

    ''' <summary>
    ''' Splits concept 31 into an exempt part capped at 15 daily units and a taxed remainder. It
    ''' also posts the exempt part to EX31 and adds the excess to the running PGR2 total. When the
    ''' concept is not captured, the Total it already holds is used as is.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPER As CLS_PERIODO = mPERIODO
            Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim oMTO_EXE As Double
            Dim sTrabs As String
            '******************************************************************************************************************
            If oCON("31").Capturado = True Then
                If oCON("31").Cap1 <> 0 Then
                    oCON("31").Total = oCON("31").Cap1
                ElseIf oCON("31").Cap2 <> 0 Then
                    oCON("31").Total = oCON("31").Cap2
                ElseIf oCON("31").Cap3 <> 0 Then
                    oCON("31").Total = oCON("31").Cap3
                Else
                    oCON("31").Total = 0
                End If
                GoTo Calcula
            End If

Calcula:
            ' The cap is 15 times UMA_Diario when Exento_UMA is set, else 15 times
            ' SalarioMinimoDf; a daily rate of 100 gives 1500.
            oMTO_EXE = IIf(oCON("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' Example: a Total of 2000 against a cap of 1500 gives EX31 and Exento of 1500 and
            ' Gravado of 500, and adds 500 to PGR2. PGR2 uses +=, so running this twice for the
            ' same worker adds the excess twice.
            If oCON("31").Total > oMTO_EXE Then
                oCON("EX31").Total = oMTO_EXE
                oCON("PGR2").Total += oCON("31").Total - oCON("EX31").Total
                oCON("31").Exento = oMTO_EXE
                oCON("31").Gravado = oCON("31").Total - oCON("31").Exento
            Else
                ' At or under the cap the whole Total is exempt, so PGR2 receives zero and Gravado
                ' is zero.
                oCON("EX31").Total = oCON("31").Total
                oCON("PGR2").Total += oCON("31").Total - oCON("EX31").Total
                oCON("31").Exento = oCON("31").Total
                oCON("31").Gravado = oCON("31").Total - oCON("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 40 from a per-day or per-month rate chosen by CategoriaFactor. The result is
    ''' capped at the daily rate times the DNOM total and is treated as fully taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPER As CLS_PERIODO = mPERIODO

            Dim oUMA_FRA As Double
            Dim oSM_FRA As Double
            Dim oSD As Double
            Dim oDIASDEL_MES As Double
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mdias As Double
            Dim mAsistencia As Double
            Dim oSDI_MAX As Double

            Dim oMTO_EXE As Double
            Dim sTrabs As String

            ' AplicaUma must equal the exact string "SI" to use UMA_Diario; any other value
            ' selects SalarioMinimoDf.
            oUMA_FRA = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            oSM_FRA = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' dias is the length of the calendar month containing the period start, so monthly
            ' rates are prorated over 28 to 31 days whatever the period length.
            Dim dias As Integer = Date.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))
            mAsistencia = mCONCEPTOS("DNOM").Total
            ' Cap example: a daily rate of 100 and a DNOM total of 15 give oSDI_MAX of 1500.
            oSDI_MAX = oUMA_FRA * mAsistencia


            oCONCEPTO = mCONCEPTOS("40")

            ' A captured Cap1 bypasses the exclusion list, the rate formulas and the cap, and goes
            ' straight to the exempt/taxed split.
            If oCONCEPTO.Capturado = True Then
                oCONCEPTO.Total = oCONCEPTO.Cap1
                GoTo Exento
            End If

            ' Trab_p_punt must hold comma-wrapped keys such as ",A1,B2,"; a key with no comma
            ' before or after it is not matched. An excluded worker keeps whatever Total concept
            ' 40 already had, with Exento and Gravado untouched.
            If InStr(gPARAMS02.Trab_p_punt, "," & oTRA.Clave.Trim & ",") <> 0 Then Exit Function


            ' DAUS days are deducted only when PagoVigencia is "NO". Example: DVIG 15, SEPD 0,
            ' DPEND 0 and DAUS 2 give 13 days with "NO" and 15 otherwise.
            If gPARAMS02.PagoVigencia = "NO" Then
                mdias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
            Else
                mdias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
            End If

            Dim mDI_MES As Double
            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                mDI_MES = 15
            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                mDI_MES = 7
            End If

            Dim mDiasTrab As Double

            mDiasTrab = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

            ' Exactly one of the per-day (p) and per-month (c) rates must be positive. If both are
            ' positive or both are zero, neither branch runs and Total keeps its previous value.
            ' Per-day uses concepts 01 plus 02; per-month prorates by mdias, for example 3100 / 31
            ' * 13 = 1300.
            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                    oCONCEPTO.Total = mDiasTrab * gPARAMS02.PremioPuntualidadCp
                ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                    oCONCEPTO.Total = (gPARAMS02.PremioPuntualidadCc / dias) * mdias
                End If
            Else
                If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                    oCONCEPTO.Total = mDiasTrab * gPARAMS02.PremioPuntualidadSp
                ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                    oCONCEPTO.Total = (gPARAMS02.PremioPuntualidadSc / dias) * mdias
                End If
            End If

            ' Clamping uses >=, so a Total equal to the cap is simply reassigned the same value.
            If oCONCEPTO.Total >= oSDI_MAX Then
                oCONCEPTO.Total = oSDI_MAX
            End If


Exento:
            ' Concept 40 is never exempt here; Gravado always equals Total.
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_40_PremioPuntualidad, applied to concept 41 with its own exclusion list
    ''' Trab_p_asis and its own PremioAsistencia rates. The rate pair is chosen by CategoriaFactor
    ''' "C", the result is capped at the daily rate times DNOM, and it is fully taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPER As CLS_PERIODO = mPERIODO

            Dim oUMA_FRA As Double
            Dim oSM_FRA As Double
            Dim oSD As Double
            Dim oDIASDEL_MES As Double
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mdias As Double
            Dim mAsistencia As Double
            Dim oSDI_MAX As Double

            Dim oMTO_EXE As Double
            Dim sTrabs As String


            oUMA_FRA = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            oSM_FRA = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim dias As Integer = Date.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))
            mAsistencia = mCONCEPTOS("DNOM").Total
            oSDI_MAX = oUMA_FRA * mAsistencia


            oCONCEPTO = mCONCEPTOS("41")

            If oCONCEPTO.Capturado = True Then
                oCONCEPTO.Total = oCONCEPTO.Cap1
                GoTo Exento
            End If

            ' The exclusion list needs commas around each key; a match exits without touching
            ' concept 41.
            If InStr(gPARAMS02.Trab_p_asis, "," & oTRA.Clave.Trim & ",") <> 0 Then Exit Function


            If gPARAMS02.PagoVigencia = "NO" Then
                mdias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
            Else
                mdias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
            End If

            Dim mDI_MES As Double
            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                mDI_MES = 15
            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                mDI_MES = 7
            End If

            Dim dias_nom As Double

            dias_nom = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

            ' If both rates of a pair are zero or both are positive, Total keeps its prior value;
            ' the cap below still applies to it.
            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                    oCONCEPTO.Total = dias_nom * gPARAMS02.PremioAsistenciaCp
                ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                    oCONCEPTO.Total = (gPARAMS02.PremioAsistenciaCc / dias) * mdias
                End If
            Else
                If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                    oCONCEPTO.Total = dias_nom * gPARAMS02.PremioAsistenciaSp
                ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                    oCONCEPTO.Total = (gPARAMS02.PremioAsistenciaSc / dias) * mdias
                End If
            End If

            If oCONCEPTO.Total >= oSDI_MAX Then
                oCONCEPTO.Total = oSDI_MAX
            End If

Exento:
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 42 from per-day or per-month rates chosen by the first letter of
    ''' TipoTrabajador and limits it to a prorated exempt ceiling. The whole amount is recorded as
    ''' exempt, posted to EX42 and added to EXEN. MOD_CALCULO "F" drops the DVAC/DVAA/SEPVA days and
    ''' zeroes the concept unless it is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPER As CLS_PERIODO = mPERIODO

            Dim oUMA_FRA As Double
            Dim gCONCEPTO As CLS_CONCEPTO
            Dim mdias As Double
            Dim mAsistencia As Double
            Dim oSDI_MAX As Double

            Dim oDEDUCIBLE As Double
            Dim oMTO_EXE As Double

            Dim oSDI As Double
            Dim oSDIASISI As Double
            Dim oSD_BAJA As Double
            Dim sTrabs As String
            Dim nse, i, msalbase, mMontoBaseFA, mTopeFA, base_anterior As Double
            Dim MFecha, ubase_ant As String
            Dim upue, canal_ac As String
            Dim grid As DataGrid
            Dim odias, oDias_DB, oDiasT, odias_s As Double
            Dim oDias_Inc, odias_pri As Double
            Dim oDias_Ini, oDias_Fin As Date
            Dim mgravado As Double

            Dim oTOT_DIAS As Double = 0
            Dim oTOT_PRIMA As Double = 0
            Dim oFA_LETRA As String
            Dim oDIASDEL_MES As Double

            Dim FA_P As Double
            Dim FA_C As Double

            oPER = mPERIODO
            oTRA = mTRABAJADOR
            gCON = mCONCEPTOS
            oUMA_FRA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' oSD_BAJA sums the DVAC, DVAA and SEPVA days. It feeds both the exempt ceiling and
            ' the base days, and is zero in "F" mode.
            oSD_BAJA = gCON("DVAC").Total + gCON("DVAA").Total + gCON("SEPVA").Total
            Dim dias As Integer = Date.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))


            If MOD_CALCULO = "F" Then
                oSD_BAJA = 0
            End If
            ' Ceiling example: UMA 100 gives 100 * 30.4 * 10 * 0.13 = 3952, which divided by 30 is
            ' about 131.73 per day. With DNOM at 15 and the other day concepts at 0, the ceiling
            ' is about 1976.
            oMTO_EXE = oUMA_FRA * 30.4 * 10 * 0.13
            oMTO_EXE = (oMTO_EXE / 30) * (gCON("DNOM").Total + oSD_BAJA + gCON("SEPD").Total + gCON("DPEND").Total + gCON("DIASO").Total)

            Dim diasmes As Integer = oPER.Dias

            Dim FA_CP As Double = 0
            Dim FA_VT As Double = 0

            Dim MTO_FA As Double

            Dim oBASE_SUELDO As Double


            ' A captured Cap1 is taken as is and is not limited by the exempt ceiling.
            If mCONCEPTOS("42").Capturado Then
                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                MTO_FA = mCONCEPTOS("42").Total

                ' In "F" mode, a concept not flagged IsFiniquito is cleared and marked uncaptured,
                ' so the final writes below post 0 to 42, EX42 and EXEN.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    MTO_FA = 0
                    mCONCEPTOS("42").Cap1 = MTO_FA
                    mCONCEPTOS("42").Cap2 = MTO_FA
                    mCONCEPTOS("42").Cap3 = MTO_FA
                    mCONCEPTOS("42").Total = MTO_FA
                    mCONCEPTOS("42").Capturado = False

                End If


                ' These two values are overwritten by the common assignments after the If block.
                gCON("42").Exento = MTO_FA
                gCON("42").Gravado = 0
            Else

                ' The department and position lists use the same comma-wrapped format as the other
                ' exclusion lists. A match exits before anything is written, including EX42 and
                ' EXEN.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & oTRA.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & oTRA.ClavePuesto.Trim & ",") <> 0 Then Exit Function


                oBASE_SUELDO = gCON("DVIG").Total + oSD_BAJA + gCON("SEPD").Total + gCON("DPEND").Total
                mdias = oSD_BAJA + gCON("DIASC").Total + gCON("DPEND").Total + gCON("SEPD").Total

                odias_s = gCON("DAUS").Total - gCON("DIASO").Total

                ' Base days are DVIG plus oSD_BAJA, DIASC, DPEND and SEPD, less DAUS net of DIASO,
                ' floored at zero. Example: DVIG 15, DIASC 0, DAUS 3 and DIASO 1 give 13.
                oBASE_SUELDO = gCON("DVIG").Total + mdias - odias_s

                If oBASE_SUELDO <= 0 Then
                    oBASE_SUELDO = 0
                End If

                Dim oDI_MES As Double = gCON("01").Total + gCON("02").Total

                ' Workers whose TipoTrabajador starts with "S" use the Sp/Sc rates and all others
                ' use Cp/Cc; p_40 and p_41 test CategoriaFactor instead. If neither rate branch
                ' applies, MTO_FA stays 0.
                If Mid(oTRA.TipoTrabajador.Trim, 1, 1) = "S" Then
                    If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                        MTO_FA = oDI_MES * gPARAMS02.FondoAhorroSp
                    ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                        MTO_FA = (gPARAMS02.FondoAhorroSc / dias) * oBASE_SUELDO
                    End If
                Else
                    If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                        MTO_FA = oDI_MES * gPARAMS02.FondoAhorroCp
                    ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                        MTO_FA = (gPARAMS02.FondoAhorroCc / dias) * oBASE_SUELDO
                    End If
                End If
                ' Cap1 keeps the base days used by the per-month formula; "F" mode below clears
                ' it.
                gCON("42").Cap1 = oBASE_SUELDO
                gCON("42").Total = MTO_FA

                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    MTO_FA = 0
                    mCONCEPTOS("42").Cap1 = MTO_FA
                    mCONCEPTOS("42").Cap2 = MTO_FA
                    mCONCEPTOS("42").Cap3 = MTO_FA
                    mCONCEPTOS("42").Total = MTO_FA
                    mCONCEPTOS("42").Capturado = False

                End If

                ' Only the calculated amount is limited here; for example, 2200 against a ceiling
                ' of 1976 becomes 1976.
                If MTO_FA > oMTO_EXE Then
                    MTO_FA = oMTO_EXE
                End If

            End If

            ' Because Total and Exento both get MTO_FA, Gravado is always zero. EXEN accumulates
            ' with +=, so running this twice for one worker counts EX42 twice.
            gCON("42").Total = MTO_FA
            gCON("EX42").Total = MTO_FA
            gCON("EXEN").Total += gCON("EX42").Total
            gCON("42").Exento = MTO_FA
            gCON("42").Gravado = gCON("42").Total - gCON("42").Exento
        Catch ex As Exception

            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44 from the first nonzero captured amount, or else from the Saldo of balance
    ''' "54" when that balance exists. Without either, Total keeps its previous value. The concept
    ''' is neither exempt nor taxed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ANA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS("44")

            If oCONCEPTO.Capturado = True Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                If mSALDOS("54") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS("54").Saldo
                End If
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_44 for concept 44A, taking the uncaptured amount from balance "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ANA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS("44A")

            If oCONCEPTO.Capturado = True Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                If mSALDOS("54A") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS("54A").Saldo
                End If
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Folds concepts 44, 44A and 28 into 44Z and then zeroes those three. It must therefore run
    ''' after they are computed and only once per calculation; a second run would find them at zero.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Unlike the other captured branches, if Cap1, Cap2 and Cap3 are all zero, Total is
            ' left as it was rather than set to 0.
            If gCON("44Z").Capturado = True Then
                If gCON("44Z").Cap1 <> 0 Then
                    gCON("44Z").Total = gCON("44Z").Cap1
                ElseIf gCON("44Z").Cap2 <> 0 Then
                    gCON("44Z").Total = gCON("44Z").Cap2
                ElseIf gCON("44Z").Cap3 <> 0 Then
                    gCON("44Z").Total = gCON("44Z").Cap3
                End If
            Else
                gCON("44Z").Total = gCON("44").Total + gCON("44A").Total + gCON("28").Total
            End If

            ' The source totals are zeroed even when 44Z was captured, so a captured 44Z replaces
            ' them rather than adding to them.
            gCON("44").Total = 0
            gCON("44A").Total = 0
            gCON("28").Total = 0

            gCON("44Z").Exento = 0
            gCON("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 from per-day or per-month rates chosen by CategoriaFactor and limits the
    ''' calculated amount to a prorated exempt ceiling. The exempt amount is mirrored into concept
    ''' 49.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTRA As CLS_TRABAJADORc
        Try

            Dim oPER As CLS_PERIODO = mPERIODO
            oTRA = mTRABAJADOR

            Dim gCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim oUMA_FRA As Double
            Dim oDIASDEL_MES As Double
            Dim oSD As Double

            Dim oMONTO_EXENTO As Double

            Dim MTO_VD As Double

            Dim oDIV As Double

            Dim grid As DataGrid


            Dim oCONCEPTO As CLS_CONCEPTO
            Dim FA As CLS_CONCEPTO
            Dim indice, idx, p As Integer
            Dim MAXFONACOT As Double
            Dim i As Integer
            Dim oTOT_DIAS As Double
            Dim oTOT_PRIMA As Double
            Dim oFA_LETRA As String
            Dim SBC_FA As Double
            Dim oVD_LETRA As String

            Dim sql As String
            Dim FA_P As Double
            Dim FA_C As Double

            Dim salario, salariom, salarioma, factor_t, imp_fa As Double
            Dim SDI_MAX As Double
            Dim dias_nom As Double

            Dim mMontoVD As Double

            ' SDI_MAX here is a day count: DVIG, DVAC, SEPD, DPEND, DVAA and SEPVA, less DAUS net
            ' of DIASO. It multiplies the prorated per-month rate.
            SDI_MAX = gCON("DVIG").Total + gCON("DVAC").Total + gCON("SEPD").Total + gCON("DPEND").Total + gCON("DVAA").Total + gCON("SEPVA").Total

            SDI_MAX = SDI_MAX - (gCON("DAUS").Total - gCON("DIASO").Total)

            ' A worker whose FechaIngreso falls inside the period instead gets the inclusive day
            ' count from FechaIngreso to FechaFinal. For example, a start on day 10 and a period
            ' end on day 15 give 6.
            If DateTime.Compare(oTRA.FechaIngreso, oPER.FechaInicial) >= 0 And DateTime.Compare(oTRA.FechaIngreso, oPER.FechaFinal) <= 0 Then

                SDI_MAX = DateDiff(DateInterval.Day, oTRA.FechaIngreso, oPER.FechaFinal) + 1
            End If

            Dim dias_mes As Integer = DateTime.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))

            oUMA_FRA = IIf(gCON("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Ceiling example: a rate of 100 in a 30-day month, with 15 days across the listed
            ' concepts, gives 100 * 30.4 / 30 * 15 = 1520.
            oMONTO_EXENTO = oUMA_FRA * 30.4
            oMONTO_EXENTO = oMONTO_EXENTO / dias_mes * (gCON("DNOM").Total + gCON("DVAC").Total + gCON("SEPD").Total + gCON("DPEND").Total + gCON("DIASO").Total + gCON("DVAA").Total + gCON("SEPVA").Total)

            mMontoVD = 0

            Dim dias_nomina As Double

            dias_nomina = gCON("01").Total + gCON("02").Total

            ' A captured Cap1 is used for both Total and the exempt amount without the ceiling, so
            ' a captured concept 45 is fully exempt.
            If gCON("45").Capturado = True Then

                mMontoVD = gCON("45").Cap1
                MTO_VD = mMontoVD


            Else

                If oTRA.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                        mMontoVD = dias_nomina * gPARAMS02.ValesDespensaCp
                    ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                        mMontoVD = (gPARAMS02.ValesDespensaCc / dias_mes) * SDI_MAX
                    End If
                Else
                    If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                        mMontoVD = dias_nomina * gPARAMS02.ValesDespensaSp
                    ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                        mMontoVD = (gPARAMS02.ValesDespensaSc / dias_mes) * SDI_MAX
                    End If
                End If


                ' After this clamp MTO_VD always equals mMontoVD, so calculated amounts have a
                ' Gravado of zero.
                If mMontoVD > oMONTO_EXENTO Then
                    mMontoVD = oMONTO_EXENTO
                End If

                MTO_VD = IIf(mMontoVD <= oMONTO_EXENTO, mMontoVD, oMONTO_EXENTO)

            End If

            gCON("45").Total = mMontoVD
            ' Concept 49 receives the same exempt amount as concept 45.
            gCON("49").Total = MTO_VD
            gCON("45").Exento = MTO_VD
            gCON("45").Gravado = gCON("45").Total - gCON("45").Exento

            Exit Function

        Catch ex As Exception
            ' oTRA is declared outside Try so the worker key can be included in the message.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & oTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 46 takes Cap1 when captured, otherwise keeps the Total set elsewhere, and is always
    ''' fully taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR

            If gCON("46").Capturado = True Then
                gCON("46").Total = gCON("46").Cap1
            End If
            gCON("46").Exento = 0
            gCON("46").Gravado = gCON("46").Total - gCON("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 follows the same rule as concept 46: the captured Cap1 or the existing Total, all
    ''' of it taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gCON("50").Capturado = True Then
                gCON("50").Total = gCON("50").Cap1
            End If
            gCON("50").Exento = 0
            gCON("50").Gravado = gCON("50").Total - gCON("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
