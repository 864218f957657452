' Payroll formulas that work out one worker's concept totals for a period, reading and writing the
' shared concept collection by code (DNOM, DVIG, DAUS, PIMSP and so on) instead of returning
' values. The day counts feed the later steps. SEPD reads DVIG, DINCAP and DAUS and then rewrites
' the absence counts and DAUS. The provision formulas read DAUS, DINCAP, DNOM and DPEND, so their
' results depend on which day steps ran before them. Rates and factors come from shared tables:
' gPARAMS02, dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. Each method catches its own
' exceptions and shows them in a message box, so a failed step leaves the totals it had not yet
' written unchanged and the run carries on.
Imports System.Math

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

#Region " previsions social "

    '***** 001 NOMBRE : 49  control: 2
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CT00 As CLS_TRABAJADORc
        Dim CT01 As CLS_PERIODO
        Dim Cp As CLS_COLLECTION_CONCEPTOS

        Dim varCT1 As Integer
        Dim varCT2 As Double
        Dim varCT3 As Double
        Dim varCT4 As Double

        Try
            CT00 = mTRABAJADOR
            CT01 = mPERIODO
            Cp = mCONCEPTOS

            ' Paid days are DNOM plus DPEND, rounded to a whole number by CInt; a total of 6.5
            ' rounds to 6 and 7.5 rounds to 8.
            varCT1 = CInt(Cp.Item("DNOM").Total + Cp.Item("DPEND").Total)
            ' The exempt cap is the minimum wage times the paid days, with decimals cut off. A
            ' minimum wage of 100.5 over 7 days gives 703.5, which becomes 703.
            varCT3 = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(CT00, CT01))
            varCT4 = varCT3 * varCT1
            varCT4 = Decimal.Truncate(CDec(varCT4))
            Dim sConcepto As Object
            ' Each configured concept is added onto the existing total of concept 49, not assigned
            ' to it, so whatever 49 already held is kept in the sum.
            For Each sConcepto In gPARAMS02.ConceptosPrevisionSocial
                Cp.Item("49").Total += Cp.Item(sConcepto).Total
            Next

            ' Exempt is the lesser of the accumulated total and the cap. With a total of 900 and a
            ' cap of 703, EX49 becomes 703 and 197 goes to the taxable base PGR1.
            varCT2 = IIf(Cp.Item("49").Total <= varCT4, Cp.Item("49").Total, varCT4)
            Cp.Item("EX49").Total = varCT2
            ' EXEN and PGR1 are running totals shared with other concepts, so this step adds to
            ' them rather than replacing them.
            Cp.Item("EXEN").Total += Cp.Item("EX49").Total
            Cp.Item("PGR1").Total += Cp.Item("49").Total - Cp.Item("EX49").Total

            ' Concept 49 keeps its own exempt/taxable split, and the two parts always add up to
            ' its total.
            Cp.Item("49").Exento = varCT2
            Cp.Item("49").Gravado = Cp.Item("49").Total - Cp.Item("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Dias "
    '**** 001 NOMBRE : DVAC  control :2
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CT00 As CLS_TRABAJADORc
        Dim CT01 As CLS_PERIODO
        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Dim CT02 As Integer = 0

        Try
            CT00 = mTRABAJADOR
            CT01 = mPERIODO
            Cp = mCONCEPTOS

            ' A captured value replaces the total only when it is nonzero. A captured zero leaves
            ' DVAC as it was and also skips the worker's own vacation days.
            If Cp.Item("DVAC").Capturado Then
                If Cp.Item("DVAC").Cap1 <> 0 Then
                    Cp.Item("DVAC").Total = Cp.Item("DVAC").Cap1
                End If
            Else
                ' When nothing is captured, the worker's vacation days apply only if positive;
                ' otherwise DVAC keeps its prior total.
                CT02 = CT00.DiasVacaciones
                If CT02 > 0 Then
                    Cp.Item("DVAC").Total = CT02
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '***** 001 NOMBRE : DVIG control 2
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CT00 As CLS_TRABAJADORc
        Dim CT01 As CLS_PERIODO
        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Dim CT02 As Double = 0.0
        Dim CT03 As Double = 0.0

        Try
            CT00 = mTRABAJADOR
            CT01 = mPERIODO
            Cp = mCONCEPTOS

            ' Unlike DVAC, a captured DVIG is used as is, even when Cap1 is zero.
            If Cp.Item("DVIG").Capturado Then
                Cp.Item("DVIG").Total = Cp.Item("DVIG").Cap1
            Else
                ' Vacation days, DIASC and DPXP are taken off the worker's days worked, so DVAC
                ' must already be computed before this step.
                CT02 = Cp.Item("DVAC").Total + Cp.Item("DIASC").Total + Cp.Item("DPXP").Total
                CT03 = Cp.Item("DIASF").Total + Cp.Item("DIASM").Total + Cp.Item("DIAST").Total + Cp.Item("DIASO").Total + _
                Cp.Item("DIASP").Total + Cp.Item("DIASR").Total + Cp.Item("DIASS").Total

                Cp.Item("DVIG").Total = CT00.DiasTrabajados - CT02

                ' Periods whose category starts with "S" are capped at 6 days unless the period is
                ' flagged as year end. All three conditions use And, so every one is evaluated.
                If Mid(CT01.Categoria, 1, 1) = "S" And Cp.Item("DVIG").Total > 6 And CT01.IsAnioFin = False Then
                    Cp.Item("DVIG").Total = 6
                End If

                ' With PagoVigencia "NO", a "Q" period for a worker on the zone minimum wage in
                ' companies 003/005 and branches 043/042 recomputes DVIG without any cap.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(CT01.Categoria, 1, 1) = "Q" And CT00.SueldoDiario = gPARAMS02.SalarioMinimoZona And _
 (CT00.ClaveCompania = "003" Or CT00.ClaveCompania = "005") And _
 (CT00.ClaveSucursal = "042" Or CT00.ClaveSucursal = "043") Then
                        Cp.Item("DVIG").Total = CT00.DiasTrabajados - CT02
                    End If
                End If

                ' The result never goes below zero. For example, 5 days worked with 7 deducted
                ' days gives -2, stored as 0.
                If Cp.Item("DVIG").Total < 0 Then
                    Cp.Item("DVIG").Total = 0
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & CT00.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    '**** 001 NOMBRE : SEPD  control :0
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CT00 As CLS_TRABAJADORc
        Dim CT01 As CLS_PERIODO
        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Dim CT02 As Int32 = 0
        Dim xxx As Object

        Try
            CT00 = mTRABAJADOR
            CT01 = mPERIODO
            Cp = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                xxx = Cp.Item("DNOM").Total / 6
            Else
                xxx = Cp.Item("DVIG").Total / 6
            End If

            ' Cap1 keeps the paid days divided by 6, and Total holds one sixth of the days in
            ' force plus incapacity days. DVIG 6 with DINCAP 0 gives a Total of 1.
            Cp.Item("SEPD").Cap1 = Cp.Item("DNOM").Total / 6
            Cp.Item("SEPD").Total = (Cp.Item("DVIG").Total + Cp.Item("DINCAP").Total) / 6

            ' DAUS is read here before being rewritten, so c_DAUS_DiasAusentismos must run first
            ' for this test to see the period's absences.
            If gPARAMS02.PagoVigencia = "NO" And Cp.Item("DAUS").Total < 7 Then
                ' Each day count of at least 1 is multiplied by 1.1666, and any count below 1
                ' becomes 0; 3 days become 3.4998. IIf evaluates both branches before choosing
                ' one.
                Cp.Item("DIASF").Total = IIf(Cp.Item("DIASF").Total >= 1, Cp.Item("DIASF").Total * 1.1666, 0)
                Cp.Item("DIASM").Total = IIf(Cp.Item("DIASM").Total >= 1, Cp.Item("DIASM").Total * 1.1666, 0)
                Cp.Item("DIAST").Total = IIf(Cp.Item("DIAST").Total >= 1, Cp.Item("DIAST").Total * 1.1666, 0)
                Cp.Item("DIASO").Total = IIf(Cp.Item("DIASO").Total >= 1, Cp.Item("DIASO").Total * 1.1666, 0)
                Cp.Item("DIASP").Total = IIf(Cp.Item("DIASP").Total >= 1, Cp.Item("DIASP").Total * 1.1666, 0)
                Cp.Item("DIASR").Total = IIf(Cp.Item("DIASR").Total >= 1, Cp.Item("DIASR").Total * 1.1666, 0)
                Cp.Item("DIASS").Total = IIf(Cp.Item("DIASS").Total >= 1, Cp.Item("DIASS").Total * 1.1666, 0)
                Cp.Item("DIASC").Total = IIf(Cp.Item("DIASC").Total >= 1, Cp.Item("DIASC").Total * 1.1666, 0)
                Cp.Item("DIASX").Total = IIf(Cp.Item("DIASX").Total >= 1, Cp.Item("DIASX").Total * 1.1666, 0)

                ' DVAC is scaled the same way, so any step that reads DVAC after this one sees the
                ' scaled value.
                Cp.Item("DVAC").Total = IIf(Cp.Item("DVAC").Total >= 1, Cp.Item("DVAC").Total * 1.1666, 0)

                ' DAUS is rebuilt from the scaled counts plus the unscaled DINCAP, leaving out
                ' DIASC, DIASX and DVAC. With DIASF 3.4998, DINCAP 1 and the others 0, DAUS
                ' becomes 4.4998.
                Cp.Item("DAUS").Total = Cp.Item("DIASF").Total + Cp.Item("DINCAP").Total + Cp.Item("DIASM").Total + _
                Cp.Item("DIAST").Total + Cp.Item("DIASO").Total + Cp.Item("DIASP").Total + _
                Cp.Item("DIASR").Total + Cp.Item("DIASS").Total
            Else
                ' In every other case DAUS is forced to 7, whatever it held before; PIMSP and
                ' PINFP later read this value.
                Cp.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & CT00.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '**** 001 NOMBRE : DAUS  control :0
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CT00 As CLS_TRABAJADORc
        Dim Cp As CLS_COLLECTION_CONCEPTOS

        Try
            CT00 = mTRABAJADOR
            Cp = mCONCEPTOS
            ' A nonzero Cap1 or the captured flag makes Cap1 the total. Otherwise the total is the
            ' absence days held on the worker.
            If Cp.Item("DAUS").Cap1 <> 0 Or Cp.Item("DAUS").Capturado Then
                Cp.Item("DAUS").Total = Cp.Item("DAUS").Cap1
            Else
                Cp.Item("DAUS").Total = CT00.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    '***** 001 NOMBRE : DPE control 2
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CT00 As CLS_TRABAJADORc
        Dim CT01 As CLS_PERIODO
        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Dim CT02 As DataTable
        Dim CT03 As Integer
        Dim CT04 As String
        Dim CT05() As DataRow

        Try
            CT00 = mTRABAJADOR
            Cp = mCONCEPTOS
            CT01 = mPERIODO

            System.Diagnostics.Debug.WriteLine("FechaInicial : " & CT01.FechaInicial & "   FechaFinal : " & CT01.FechaFinal)
            ' Special-permit days are the worker's absence rows of type PE dated within the
            ' period, both ends included; each matching row counts as one day.
            CT02 = CT00.GetAusentismos
            If CT02 IsNot Nothing Then
                ' DataTable filter expressions take dates between # signs in month/day/year order,
                ' so the dates are formatted that way.
                CT04 = "(fecha_ausentismo>=#" & Format(CT01.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(CT01.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                CT05 = CT02.Select(CT04)
                CT03 = CT05.Length
            End If
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & CT01.FechaInicial & "   FechaFinal : " & CT01.FechaFinal & "  total: " & CT03)

            ' CT03 starts at 0, so a worker with no absence table gets a DPE of 0.
            Cp.Item("DPE").Total = CT03
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    '**** 001 NOMBRE : DDESC control: 2
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Try
            Cp = mCONCEPTOS
            Cp.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    '**** 001 NOMBRE : DINCAP  control :2
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Try
            Cp = mCONCEPTOS
            ' The same rule as DAUS applies: a captured or nonzero Cap1 wins over the worker's
            ' incapacity days.
            If Cp.Item("DINCAP").Cap1 <> 0 Or Cp.Item("DINCAP").Capturado Then
                Cp.Item("DINCAP").Total = Cp.Item("DINCAP").Cap1
            Else
                Cp.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " provisiones "

    '***** 001 NOMBRE : PIMSP  control: 2
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CT00 As CLS_PERIODO
        Dim Cp As CLS_COLLECTION_CONCEPTOS

        Dim varCT1 As Double
        Dim varCT2 As Double
        Dim varCT3 As Double
        Dim varCT4 As Double
        Dim varCT5 As Double
        Dim varCT6 As Double

        Dim varCT7 As Double
        Dim varCT8 As Double
        Dim varCT9 As Double
        Dim varCT10 As Double
        Dim varCT11 As Double
        Dim varCT12 As Double
        Dim varCT13 As Double
        Dim varCT14 As Double
        Dim varCT15 As Double
        Dim varCT16 As Integer
        Dim varCT17 As Integer
        Dim varCT18() As DataRow
        Dim varCT19 As Double
        Dim varCT20 As Double
        Dim varCT21 As DataRow
        Dim varCT22 As Double
        Dim varCT23 As Double
        Dim varCT24 As Double
        Dim varCT25 As Double
        Dim varCT26 As Double
        Dim varCT27 As Double

        Try
            CT00 = mPERIODO
            Cp = mCONCEPTOS

            varCT20 = gPARAMS02.SalarioMinimoDf
            ' Two wage bases are derived from the minimum wage: 25 times it for the upper cap and
            ' 3 times it for the excess threshold. At 200, these are 5000 and 600.
            varCT23 = varCT20 * 25
            varCT24 = varCT20 * 3

            ' Rates come from the newest dbPORCIMSS row dated no later than now. If no row
            ' matches, every rate stays 0 and the provision is 0.
            varCT18 = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
            If varCT18.Length > 0 Then
                varCT21 = varCT18(0)

                varCT1 = varCT21("cfp")
                varCT2 = varCT21("cpp")
                varCT9 = varCT21("pdp")
                varCT27 = varCT21("crpp")
                varCT6 = varCT21("ivp")
                varCT7 = varCT21("guard")
                varCT25 = varCT21("ivst")
                ' Only retiro, cvp and APINF fall back to 0 when null; the other rate columns are
                ' read directly.
                varCT26 = IIf(Not IsDBNull(varCT21("retiro")), varCT21("retiro"), 0)
                varCT13 = IIf(Not IsDBNull(varCT21("cvp")), varCT21("cvp"), 0)

                varCT5 = IIf(Not IsDBNull(varCT21("APINF")), varCT21("APINF"), 0)
            End If

            varCT16 = Cp.Item("DAUS").Total
            varCT17 = Cp.Item("DINCAP").Total

            ' The work-risk rate comes from the worker's employer registration row, with quotes in
            ' the key doubled. A worker with no row gets a rate of 0.
            varCT18 = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
            If varCT18.Length > 0 Then
                varCT21 = varCT18(0)

                varCT11 = varCT21("RIESGO_TRABAJO")
            Else
                varCT11 = 0
            End If

            ' The fixed fee uses the minimum wage over the period days minus incapacity days. At
            ' 200 over 15 days with 0 incapacity and a rate of 20.4, this gives 612.
            varCT4 = varCT20 * (mPERIODO.Dias - varCT17) * (varCT1 / 100)
            ' Only the part of the integrated wage above 3 minimum wages is charged. With a wage
            ' of 700, 600 as the threshold, 15 days and a rate of 1.1, this gives 100 × 15 × 0.011
            ' = 16.5.
            If mTRABAJADOR.SueldoIntegrado > varCT24 Then
                varCT3 = (mTRABAJADOR.SueldoIntegrado - varCT24) * (mPERIODO.Dias - varCT17) * (varCT2 / 100)
            Else
                varCT3 = 0
            End If


            varCT15 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - varCT17) * (varCT9 / 100)
            varCT12 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - varCT17) * (varCT27 / 100)
            ' Risk, IV, daycare and CV charges deduct both incapacity and absence days (DAUS as
            ' left by SEPD). The pdp and crpp charges deduct incapacity days only.
            varCT10 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (varCT17 + varCT16)) * (varCT11 / 100)
            ' At or above 25 minimum wages, the base becomes the minimum wage times the ivst
            ' factor instead of the worker's wage.
            If mTRABAJADOR.SueldoIntegrado >= varCT23 Then
                varCT8 = varCT20 * varCT25 * (mPERIODO.Dias - (varCT17 + varCT16)) * (varCT6 / 100)
            Else
                varCT8 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (varCT17 + varCT16)) * (varCT6 / 100)

            End If

            varCT14 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (varCT17 + varCT16)) * (varCT7 / 100)

            If mTRABAJADOR.SueldoIntegrado >= varCT23 Then
                varCT22 = varCT20 * varCT25 * (mPERIODO.Dias - (varCT17 + varCT16)) * (varCT13 / 100)
                varCT19 = varCT20 * varCT25 * (Cp.Item("DNOM").Total + Cp.Item("DPEND").Total) * (varCT5 / 100)
            Else
                varCT22 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (varCT17 + varCT16)) * (varCT13 / 100)

                varCT19 = mTRABAJADOR.SueldoIntegrado * (Cp.Item("DNOM").Total + Cp.Item("DPEND").Total) * (varCT5 / 100)

            End If

            ' PROIV and PROCV are also stored on their own, and both are included in the PIMSP
            ' sum.
            Cp.Item("PROIV").Total = varCT8
            Cp.Item("PROCV").Total = varCT22
            Cp.Item("PIMSP").Total = varCT4 + varCT3 + varCT15 + varCT12 + varCT10 + varCT8 + varCT14 + varCT22
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    '***** 001 NOMBRE : PINFP  control: 2
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CT00 As CLS_TRABAJADORc
        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Dim varCT1 As Int32

        Try
            CT00 = mTRABAJADOR
            Cp = mCONCEPTOS
            ' The absence total is converted to Int32, which rounds it: a DAUS of 3.4998 becomes
            ' 3, and 4.5 becomes 4.
            varCT1 = Cp.Item("DAUS").Total
            ' The provision is 5% of the integrated wage over the period days minus absences. A
            ' wage of 400 over 15 days with 3 absence days gives 240.
            Cp.Item("PINFP").Total = CT00.SueldoIntegrado * (mPERIODO.Dias - varCT1) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    '**** 001 NOMBRE : PROAG  control :0
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CT00 As Integer
        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Dim varCP0 As Integer
        Dim varCP1 As Double

        Try
            Cp = mCONCEPTOS

            ' Completed years of service at the period end, plus one (the year in course).
            CT00 = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The factor row is matched by trimmed worker type and by seniority as text. If no row
            ' matches, the provision stays 0.
            Dim varCP2() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & CT00 & "'")
            If varCP2.Length > 0 Then
                varCP0 = varCP2(0)("dias_aguinaldo")
                ' Annual days are spread over 365 and applied to the paid days. For 15 days, 7
                ' paid days and a 300 daily wage, this gives about 86.30; the / operator divides
                ' as Double even though varCP0 is an Integer.
                varCP1 = varCP0 / 365 * (Cp.Item("DNOM").Total + Cp.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            Cp.Item("PROAG").Total = varCP1
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    '**** 001 NOMBRE : AGUI  control: 2
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Dim varCP0 As Integer
        Dim varCP1 As Integer
        Dim varCP2 As Double

        Try
            Cp = mCONCEPTOS

            varCP0 = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' This uses the same lookup and formula as PROAG, with the result written to AGUI
            ' instead.
            Dim varCP3() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & varCP0 & "'")
            If varCP3.Length > 0 Then
                varCP1 = varCP3(0)("dias_aguinaldo")
                varCP2 = varCP1 / 365 * (Cp.Item("DNOM").Total + Cp.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            Cp.Item("AGUI").Total = varCP2

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    '**** 001 NOMBRE : PVAC  control: 2
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CT00 As Integer
        Dim Cp As CLS_COLLECTION_CONCEPTOS
        Dim varCP0 As Integer
        Dim varCP1 As Double

        Try
            Cp = mCONCEPTOS

            CT00 = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim varCP2() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & CT00 & "'")
            If varCP2.Length > 0 Then
                ' This uses the same seniority lookup, with the annual vacation days in place of
                ' the year-end bonus days. For 12 days, 7 paid days and a 300 daily wage, this
                ' gives about 69.04.
                varCP0 = varCP2(0)("dias_vacaciones")
                varCP1 = varCP0 / 365 * (Cp.Item("DNOM").Total + Cp.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            Cp.Item("PVAC").Total = varCP1
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

#End Region

End Class
