' Computes payroll concepts for one worker in one period: several day counts, the exempt and
' taxable parts of concept 49, and employer provisions. Every method reads and writes the Total
' and Cap1 fields of keyed entries in the shared concepts collection, so results pass between
' methods only through that collection and the global gPARAMS02 flags. Call order matters: DNOM
' reads DVIG, DVAC, SEPD and absence totals, SEPD reads DNOM and DVIG and then rescales absence
' totals, and the provisions read DAUS, DINCAP, DNOM and DPEND. Errors are caught and shown in a
' message box instead of being rethrown, and no method returns a value.
Imports LORVAVEX.ESPIRIT.Utilidades
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO


#Region "Obtener Atributos"

    '===============================================================================
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' obtener los dias laborados 
        Dim lFALTASb As Double = 0 '-------------------------------------------------> Faltas
        ' Both accumulators start at 0 and are filled only on the non-vigencia branch, so other
        ' branches see them as 0.
        Dim lAUSENTISMBb As Double = 0 '------------------------------------------------> Ausentismos
        Dim lFACTOR_DIAS_MES_ As Double '------> Nomina
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO
        Dim gTRABAJADOR As CLS_TRABAJADORc

        Try
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS

            ' A captured DNOM wins over every rule below and also overwrites DVIG, so DVIG follows
            ' the captured payroll days.
            If gCONCEPTOS.Item("DNOM").Capturado Then
                gCONCEPTOS.Item("DNOM").Total = gCONCEPTOS.Item("DNOM").Cap1
                gCONCEPTOS.Item("DVIG").Total = gCONCEPTOS.Item("DNOM").Cap1
            Else
                ' When DVIG was captured, c_DVIG_DiasTrabajados has already set its Total from
                ' Cap1, and DNOM takes that value unchanged.
                If gCONCEPTOS.Item("DVIG").Capturado Then
                    gCONCEPTOS.Item("DNOM").Total = gCONCEPTOS.Item("DVIG").Total
                Else
                    ' Vigencia scheme: DNOM is worked days minus vacation days plus the
                    ' seventh-day total that SEPD holds at this moment.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        gCONCEPTOS.Item("DNOM").Total = gTRABAJADOR.DiasTrabajados - gCONCEPTOS.Item("DVAC").Total
                        lFACTOR_DIAS_MES_ = gCONCEPTOS.Item("DNOM").Total
                        ' lFALTASb and lAUSENTISMBb are still 0 here, so this reduces to
                        ' DiasTrabajados - DVAC + SEPD; for example 7 - 1 + 1 = 7.
                        gCONCEPTOS.Item("DNOM").Total = lFACTOR_DIAS_MES_ - (lFALTASb + lAUSENTISMBb) + gCONCEPTOS.Item("SEPD").Total
                    Else
                        ' For payroll type "1", outside year end, a DVIG above 6 caps the base at
                        ' 6 days plus SEPD instead of the worker's full worked days.
                        If gTRABAJADOR.ClaveTipoNomina.Trim = "1" And gCONCEPTOS.Item("DVIG").Total > 6 And Not gPERIODO.IsAnioFin Then
                            lFACTOR_DIAS_MES_ = 6 + gCONCEPTOS.Item("SEPD").Total
                        Else
                            lFACTOR_DIAS_MES_ = gTRABAJADOR.DiasTrabajados + gCONCEPTOS.Item("SEPD").Total
                        End If
                        ' Vacation plus DIASC days form the deduction; the eight absence types are
                        ' summed separately into lAUSENTISMBb.
                        lFALTASb = gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("DIASC").Total
                        lAUSENTISMBb = gCONCEPTOS.Item("DIASF").Total + gCONCEPTOS.Item("DINCAP").Total + gCONCEPTOS.Item("DIASM").Total + gCONCEPTOS.Item("DIAST").Total + gCONCEPTOS.Item("DIASO").Total + gCONCEPTOS.Item("DIASP").Total + gCONCEPTOS.Item("DIASR").Total + gCONCEPTOS.Item("DIASS").Total
                        ' Only lFALTASb is subtracted here, so absences do not reduce DNOM on this
                        ' branch; e.g. DiasTrabajados 7, SEPD 1, DVAC 2, DIASC 0 gives 8 - 2 = 6.
                        gCONCEPTOS.Item("DNOM").Total = lFACTOR_DIAS_MES_ - lFALTASb

                        ' Same cap as above, applied to the result: type "1" payrolls outside year
                        ' end never get more than 6 payroll days.
                        If gTRABAJADOR.ClaveTipoNomina.Trim = "1" And gCONCEPTOS.Item("DNOM").Total > 6 And Not gPERIODO.IsAnioFin Then
                            gCONCEPTOS.Item("DNOM").Total = 6
                        End If
                        ' Floors the result at 0 when vacation and DIASC days exceed the base.
                        If gCONCEPTOS.Item("DNOM").Total < 0 Then gCONCEPTOS.Item("DNOM").Total = 0

                        '------------------------------------------------
                        ' Verifica si existe pago por vigencia para los ausentismos pagados
                        gCONCEPTOS.Item("DIASF").Cap1 = gCONCEPTOS.Item("DIASF").Total
                        ' The absence Totals are copied into Cap1, starting with DIASF above, so
                        ' Cap1 keeps the unscaled counts even if c_SEPD_SeptimoDia later
                        ' multiplies the Totals by 1.1666.
                        gCONCEPTOS.Item("DINCAP").Cap1 = gCONCEPTOS.Item("DINCAP").Total
                        gCONCEPTOS.Item("DIASM").Cap1 = gCONCEPTOS.Item("DIASM").Total
                        gCONCEPTOS.Item("DIAST").Cap1 = gCONCEPTOS.Item("DIAST").Total
                        gCONCEPTOS.Item("DIASO").Cap1 = gCONCEPTOS.Item("DIASO").Total
                        gCONCEPTOS.Item("DIASP").Cap1 = gCONCEPTOS.Item("DIASP").Total
                        gCONCEPTOS.Item("DIASR").Cap1 = gCONCEPTOS.Item("DIASR").Total
                        gCONCEPTOS.Item("DIASS").Cap1 = gCONCEPTOS.Item("DIASS").Total

                        ' DAUS.Cap1 sums only five absence types (DIASF, DIASO, DIASP, DIASR,
                        ' DIASS); a nonzero value here makes c_DAUS_DiasAusentismos treat DAUS as
                        ' captured if it runs afterwards.
                        gCONCEPTOS.Item("DAUS").Cap1 = gCONCEPTOS.Item("DIASF").Cap1 + gCONCEPTOS.Item("DIASO").Cap1 + gCONCEPTOS.Item("DIASP").Cap1 + gCONCEPTOS.Item("DIASR").Cap1 + gCONCEPTOS.Item("DIASS").Cap1
                        gCONCEPTOS.Item("DAUS").Total = gCONCEPTOS.Item("DIASF").Total + gCONCEPTOS.Item("DIASO").Total + gCONCEPTOS.Item("DIASP").Total + gCONCEPTOS.Item("DIASR").Total + gCONCEPTOS.Item("DIASS").Total
                        ' This assignment replaces the one on the previous line, so DAUS.Total
                        ' ends as the sum of all eight absence types, incapacity included.
                        gCONCEPTOS.Item("DAUS").Total = gCONCEPTOS.Item("DIASF").Total + gCONCEPTOS.Item("DINCAP").Total + gCONCEPTOS.Item("DIASM").Total + gCONCEPTOS.Item("DIAST").Total + gCONCEPTOS.Item("DIASO").Total + gCONCEPTOS.Item("DIASP").Total + gCONCEPTOS.Item("DIASR").Total + gCONCEPTOS.Item("DIASS").Total
                    End If
                End If
            End If
            'ESTE CODIGO SE INSERTO POR LA CAPTURA
            'SI NO LO INSERTAMOS, JUSTAMENTE ANTES DE MOVER UN TOTAL, SET_TOTAL ASIGNA A DNOM POR LA CAPTURA Y SE MUEVE EL TOTAL.  VER MOD_DATOS
            If gCONCEPTOS.Item("DNOM").Total < 0 Then gCONCEPTOS.Item("DNOM").Total = 0
            '--------------------------------------------------------------------------------------------

        Catch ex As System.Exception
            ' gTRABAJADOR is set on the first line of the Try, so the worker key is available for
            ' the message on nearly every failure.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim lele As Object
        Dim elist As Int32
        Dim gmonto As Double
        Dim gmontoexent As Double
        Dim gSal As Double

        Try
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            ' Assigning the Double sum to an Int32 rounds to the nearest integer with ties to
            ' even, so 6.5 days becomes 6 and 7.5 becomes 8.
            elist = lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total
            ' The exemption cap is the minimum wage returned for this worker and period,
            ' multiplied by the rounded payroll plus pending days.
            gSal = MOD_FUNCIONES.GetSalarioMinimo_(gTRABAJADOR, gPERIODO)
            gmonto = gSal * elist

            ' Drops the fractional part of the cap; for example a wage of 100.5 times 6 days gives
            ' 603, and 603.9 would also give 603.
            gmonto = System.Convert.ToDouble(Decimal.Truncate(gmonto))

            ' Adds each configured social-welfare concept onto concept 49 with +=, so whatever
            ' Total 49 already held is kept and increased.
            For Each lele In gPARAMS02.ConceptosPrevisionSocial
                lCONCEPTOS.Item("49").Total += lCONCEPTOS.Item(lele).Total
            Next

            ' The exempt part is the smaller of the accumulated total and the cap; with total 800
            ' and cap 603, EX49 is 603 and 197 is taxable.
            gmontoexent = IIf(lCONCEPTOS.Item("49").Total <= gmonto, lCONCEPTOS.Item("49").Total, gmonto)
            lCONCEPTOS.Item("EX49").Total = gmontoexent
            lCONCEPTOS.Item("EXEN").Total += lCONCEPTOS.Item("EX49").Total
            ' EXEN and PGR1 are accumulated, not assigned, so the exempt and taxable parts add to
            ' amounts other concepts have already put there.
            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("49").Total - lCONCEPTOS.Item("EX49").Total
            lCONCEPTOS.Item("49").Exento = gmontoexent
            lCONCEPTOS.Item("49").Gravado = lCONCEPTOS.Item("49").Total - lCONCEPTOS.Item("49").Exento

        Catch ex As System.Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lDianVaca As Integer = 0

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO

        Try
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            ' A captured DVAC with Cap1 equal to 0 leaves the Total as it was, so entering zero
            ' does not clear a previously computed value.
            If lCONCEPTOS.Item("DVAC").Capturado Then
                If lCONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    lCONCEPTOS.Item("DVAC").Total = lCONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                ' Without capture, the Total is replaced only when the worker has positive
                ' vacation days; otherwise it keeps its earlier value.
                lDianVaca = gTRABAJADOR.DiasVacaciones
                ' aun que la persona no tenga dias de vacaciones pueden tener pago de de vacaciones
                If lDianVaca > 0 Then
                    lCONCEPTOS.Item("DVAC").Total = lDianVaca
                End If
            End If

        Catch ex As System.Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' obtener los dias laborados 
        Dim lDiasVac As Double = 0
        Dim lDiasAusen As Double = 0

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO

        Try
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            ' A captured DVIG takes Cap1 as is, skipping the caps, the absence rules and the floor
            ' at zero below.
            If lCONCEPTOS.Item("DVIG").Capturado Then
                lCONCEPTOS.Item("DVIG").Total = lCONCEPTOS.Item("DVIG").Cap1
            Else
                ' Vacation, DIASC, rest and DPXP days all come out of worked days; DVAC and DDESC
                ' should already be computed by their own methods.
                lDiasVac = lCONCEPTOS.Item("DVAC").Total + lCONCEPTOS.Item("DIASC").Total + lCONCEPTOS.Item("DDESC").Total + lCONCEPTOS.Item("DPXP").Total
                lDiasAusen = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DINCAP").Total + lCONCEPTOS.Item("DIASM").Total + lCONCEPTOS.Item("DIAST").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total
                ' For example 7 worked days with 1 vacation day and nothing else gives 6.
                lCONCEPTOS.Item("DVIG").Total = gTRABAJADOR.DiasTrabajados - lDiasVac

                ' Periods whose category starts with "S" are capped at 6 effective days unless the
                ' period closes the year.
                If Mid(gPERIODO.Categoria, 1, 1) = "S" And lCONCEPTOS.Item("DVIG").Total > 6 And Not gPERIODO.IsAnioFin Then
                    lCONCEPTOS.Item("DVIG").Total = 6
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Without vigencia payment, 6 or more absences in an "S" period (outside year
                    ' end) or 15 or more in a "Q" period set DVIG to that full length instead of
                    ' deducting them.
                    If Mid(gPERIODO.Categoria, 1, 1) = "S" And lDiasAusen >= 6 And Not gPERIODO.IsAnioFin Then
                        ' CAMBIO DE ESQUEMA 12/08/2016
                        lCONCEPTOS.Item("DVIG").Total = 6
                    ElseIf Mid(gPERIODO.Categoria, 1, 1) = "Q" And lDiasAusen >= 15 Then
                        ' CAMBIO DE ESQUEMA 03/09/2016
                        lCONCEPTOS.Item("DVIG").Total = 15
                    Else
                        ' Below those thresholds absences are subtracted one for one; 6 days with
                        ' 2 absences gives 4.
                        lCONCEPTOS.Item("DVIG").Total -= lDiasAusen
                    End If

                    ' For "Q" periods at exactly the zone minimum wage, in company "003" and
                    ' branches "042" or "043", DVIG reverts to worked days minus vacation days,
                    ' undoing the absence rules above.
                    If (Mid(gPERIODO.Categoria, 1, 1) = "Q") And gTRABAJADOR.SueldoDiario = gPARAMS02.SalarioMinimoZona _
                               And gTRABAJADOR.ClaveCompania = "003" And (gTRABAJADOR.ClaveSucursal = "042" Or gTRABAJADOR.ClaveSucursal = "043") Then
                        lCONCEPTOS.Item("DVIG").Total = gTRABAJADOR.DiasTrabajados - lDiasVac
                    End If
                End If

                ' Floors DVIG at 0 in every non-captured case, since deductions can exceed worked
                ' days.
                If lCONCEPTOS.Item("DVIG").Total < 0 Then lCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As System.Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '' Verifica si aporta un Septimo día
        Dim SepDia As Object
        Dim elDato As Integer = 0
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO

        Try
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                SepDia = lCONCEPTOS.Item("DNOM").Total / 6
            Else
                SepDia = lCONCEPTOS.Item("DVIG").Total / 6
            End If
            ' Seventh-day values are one sixth of the day counts: Cap1 from DNOM and Total from
            ' DVIG, so 6 days give 1 and 3 days give 0.5.
            lCONCEPTOS.Item("SEPD").Cap1 = lCONCEPTOS.Item("DNOM").Total / 6
            lCONCEPTOS.Item("SEPD").Total = lCONCEPTOS.Item("DVIG").Total / 6

            ' With no vigencia payment and fewer than 7 absence days, day counts of 1 or more are
            ' scaled by 1.1666 and anything below 1, fractions included, becomes 0; for example
            ' DIASF 2 becomes 2.3332. The scaling is not idempotent, so each call multiplies the
            ' current Totals again.
            If gPARAMS02.PagoVigencia = "NO" And lCONCEPTOS.Item("DAUS").Total < 7 Then
                '------------------------------------------------
                ' Ajuste de Ausentismos por Septimo Dia (16.6%)
                lCONCEPTOS.Item("DIASF").Total = IIf(lCONCEPTOS.Item("DIASF").Total >= 1, lCONCEPTOS.Item("DIASF").Total * 1.1666, 0)
                lCONCEPTOS.Item("DIASM").Total = IIf(lCONCEPTOS.Item("DIASM").Total >= 1, lCONCEPTOS.Item("DIASM").Total * 1.1666, 0)
                lCONCEPTOS.Item("DIAST").Total = IIf(lCONCEPTOS.Item("DIAST").Total >= 1, lCONCEPTOS.Item("DIAST").Total * 1.1666, 0)
                lCONCEPTOS.Item("DIASO").Total = IIf(lCONCEPTOS.Item("DIASO").Total >= 1, lCONCEPTOS.Item("DIASO").Total * 1.1666, 0)
                lCONCEPTOS.Item("DIASP").Total = IIf(lCONCEPTOS.Item("DIASP").Total >= 1, lCONCEPTOS.Item("DIASP").Total * 1.1666, 0)
                lCONCEPTOS.Item("DIASR").Total = IIf(lCONCEPTOS.Item("DIASR").Total >= 1, lCONCEPTOS.Item("DIASR").Total * 1.1666, 0)
                lCONCEPTOS.Item("DIASS").Total = IIf(lCONCEPTOS.Item("DIASS").Total >= 1, lCONCEPTOS.Item("DIASS").Total * 1.1666, 0)
                lCONCEPTOS.Item("DIASC").Total = IIf(lCONCEPTOS.Item("DIASC").Total >= 1, lCONCEPTOS.Item("DIASC").Total * 1.1666, 0)
                lCONCEPTOS.Item("DDESC").Total = IIf(lCONCEPTOS.Item("DDESC").Total >= 1, lCONCEPTOS.Item("DDESC").Total * 1.1666, 0)
                lCONCEPTOS.Item("DIASX").Total = IIf(lCONCEPTOS.Item("DIASX").Total >= 1, lCONCEPTOS.Item("DIASX").Total * 1.1666, 0)
                lCONCEPTOS.Item("DVAC").Total = IIf(lCONCEPTOS.Item("DVAC").Total >= 1, lCONCEPTOS.Item("DVAC").Total * 1.1666, 0)
                ' DINCAP is not scaled above but still counts here, so DAUS becomes the scaled
                ' absence types plus the raw incapacity days.
                lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DINCAP").Total + lCONCEPTOS.Item("DIASM").Total + lCONCEPTOS.Item("DIAST").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                ' At 7 or more absence days nothing is scaled and DAUS is fixed at 7; with
                ' vigencia payment neither adjustment happens.
                lCONCEPTOS.Item("DAUS").Total = 7
            End If
            '------------------------------------------------
        Catch ex As System.Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '         Obtiene los Dias de Ausentismos
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc

        Try
            gTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS

            ' +++++++++++++++++++++++++++++++
            ' Ausentismos Capturados 
            ' +++++++++++++++++++++++++++++++
            If lCONCEPTOS.Item("DAUS").Cap1 <> 0 Or lCONCEPTOS.Item("DAUS").Capturado Then
                ' A nonzero Cap1 counts as captured even without the Capturado flag, including one
                ' written earlier by c_DNOM_DiasDeNomina.
                lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DAUS").Cap1
            Else
                ' Otherwise the worker's own absence count replaces any earlier Total.
                lCONCEPTOS.Item("DAUS").Total = gTRABAJADOR.DiasAusentismo
            End If

        Catch ex As System.Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '         Obtiene los Dias de Permiso Especial
        Dim mTABLA As DataTable
        Dim mFILTRO As String
        Dim mROWS As DataRow()
        Dim mDIASPERMISO As Integer

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO

        Try
            gTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            gPERIODO = mPERIODO

            ' Counts special-permission days from the worker's absence table; if the table is
            ' Nothing the count keeps its default of 0.
            mTABLA = gTRABAJADOR.GetAusentismos()
            If Not (mTABLA Is Nothing) Then
                ' The filter keeps rows of type 'PE' whose date lies within the period, both end
                ' dates included, using the #MM/dd/yyyy# date literal format of DataTable.Select.
                mFILTRO = "(fecha_ausentismo>=#" & Format(gPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(gPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                mROWS = mTABLA.Select(mFILTRO)
                ' Every matching row counts as one day, so two rows on the same date count as two.
                mDIASPERMISO = mROWS.Length
            End If
            ' DPE is always overwritten, with 0 when there is no table or no matching row.
            lCONCEPTOS.Item("DPE").Total = mDIASPERMISO

        Catch ex As System.Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lCONCEPTOS = mCONCEPTOS
            ' Copies the worker's rest days directly; c_DVIG_DiasTrabajados later deducts this
            ' Total from worked days.
            lCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As System.Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lCONCEPTOS = mCONCEPTOS
            ' +++++++++++++++++++++++++++++++
            ' Incapacidades Capturadas 
            ' +++++++++++++++++++++++++++++++
            If lCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or lCONCEPTOS.Item("DINCAP").Capturado Then
                ' Same capture rule as DAUS: a nonzero Cap1 or the Capturado flag makes Cap1 the
                ' Total.
                lCONCEPTOS.Item("DINCAP").Total = lCONCEPTOS.Item("DINCAP").Cap1
            Else
                ' Otherwise the worker's incapacity days replace the Total, and DVIG later deducts
                ' them as an absence.
                lCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lDias As Integer
        Dim lDiasAus As Integer
        Dim lEnfAcci As Double = 0
        Dim lExcectEx As Double = 0
        Dim lPrestEx As Double = 0
        Dim lPensJub As Double = 0
        Dim lIVSoc As Double = 0
        Dim lGuard As Double = 0
        Dim lInvVs As Double = 0
        Dim lCtaVij As Double = 0
        Dim lRetiro As Double = 0
        Dim lInfVaj As Double = 0
        Dim lRiesgoTraj As Double
        Dim DMG25 As Double
        Dim DMG3 As Double
        Dim lprovision As Double
        Dim lExcedente As Double
        Dim lProvPensJub As Double
        Dim lPrestEx2 As Double
        Dim lProvRiesgo As Double
        Dim lProvIV As Double
        Dim lProvGuard As Double
        Dim lProvCV As Double
        Dim lProvCtaVij As Double
        Dim lprovision2 As Double

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO
        Dim lDatos() As DataRow
        Dim lReg As DataRow

        Try
            gPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS
            Dim dmgzona As Double

            dmgzona = gPARAMS02.SalarioMinimoDf
            DMG25 = dmgzona * 25
            DMG3 = dmgzona * 3

            ' ************************
            ' Obtener Datos del IMSS
            ' ************************
            lDatos = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            ' Rates come from the most recent dbPORCIMSS row dated no later than now; with no row
            ' they all stay 0 and only the work-risk term can be nonzero. Only retiro, cvp and
            ' APINF are checked for DBNull.
            If lDatos.Length > 0 Then
                lReg = lDatos(0)
                lEnfAcci = lReg("cfp")
                lExcectEx = lReg("cpp")
                lPensJub = lReg("pdp")
                lPrestEx = lReg("crpp")
                lIVSoc = lReg("ivp")
                lGuard = lReg("guard")
                lInvVs = lReg("ivst")
                lRetiro = IIf(Not IsDBNull(lReg("retiro")), lReg("retiro"), 0)
                lInfVaj = IIf(Not IsDBNull(lReg("cvp")), lReg("cvp"), 0)
                lCtaVij = IIf(Not IsDBNull(lReg("APINF")), lReg("APINF"), 0)
            End If

            ' ************************
            ' Calcular Provisones IMSS
            ' ************************
            lDias = lCONCEPTOS.Item("DAUS").Total
            ' lDias holds the absence days and lDiasAus the incapacity days; both are rounded to
            ' Integer, so a scaled DAUS of 2.3332 counts as 2.
            lDiasAus = lCONCEPTOS.Item("DINCAP").Total

            '' OBTIENE EL RIESGO DE TRABAJO AFECTADO EN AFORE.
            lDatos = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The work-risk rate is taken from the first employer-registration row for this worker
            ' key, and is 0 if none exists.
            If lDatos.Length > 0 Then
                lReg = lDatos(0)
                lRiesgoTraj = lReg("RIESGO_TRABAJO")
            Else
                lRiesgoTraj = 0
            End If

            ' 1. Provisión Enfermedades y Maternidad (Cuota Fija)
            lprovision = dmgzona * (gPERIODO.Dias - lDiasAus) * (lEnfAcci / 100)

            ' 2. Provisión Enfermedades y Maternidad (Excedente de 3 S.M. y Cuota Patronal)
            If mTRABAJADOR.SueldoIntegrado > DMG3 Then
                'Prestaciones en especie del Exedente de 3 DMGZ
                lExcedente = (mTRABAJADOR.SueldoIntegrado - DMG3) * (gPERIODO.Dias - lDiasAus) * (lExcectEx / 100)
            Else
                ' Only the integrated salary above three zone minimum wages is charged; with a
                ' minimum of 100 and a salary of 350, 50 per day is charged.
                lExcedente = 0
            End If

            ' 3. Provisión Prestaciones en Dinero
            lProvPensJub = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias - lDiasAus) * (lPensJub / 100)

            ' 4. Provisión Pensionados y Jubilados
            lPrestEx2 = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias - lDiasAus) * (lPrestEx / 100)

            ' 5. Provisión por Riesgo de Trabajo.
            lProvRiesgo = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias - (lDiasAus + lDias)) * (lRiesgoTraj / 100)

            ' 6. Provisión INVALIDEZ Y VIDA
            If mTRABAJADOR.SueldoIntegrado >= DMG25 Then
                'INVALIDEZ Y VIDA
                lProvIV = dmgzona * lInvVs * (gPERIODO.Dias - (lDiasAus + lDias)) * (lIVSoc / 100)
            Else
                ' Items 1 to 4 deduct only incapacity days from the period, while items 5 to 8
                ' deduct incapacity plus absence days; 15 days with 1 and 2 gives 12 days.
                lProvIV = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias - (lDiasAus + lDias)) * (lIVSoc / 100)
            End If

            ' 7. Provisión Guarderias
            lProvGuard = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias - (lDiasAus + lDias)) * (lGuard / 100)

            ' 8. Provisión RET C.V.
            If mTRABAJADOR.SueldoIntegrado >= DMG25 Then
                ' At or above 25 minimum wages the base becomes the zone minimum times the ivst
                ' rate instead of the integrated salary, as in item 6.
                lProvCV = dmgzona * lInvVs * (gPERIODO.Dias - (lDiasAus + lDias)) * (lInfVaj / 100)
                ' This term is based on payroll plus pending days rather than on the period days
                ' used by the other terms.
                lProvCtaVij = dmgzona * lInvVs * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total) * (lCtaVij / 100)
            Else
                lProvCV = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias - (lDiasAus + lDias)) * (lInfVaj / 100)
                lProvCtaVij = mTRABAJADOR.SueldoIntegrado * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total) * (lCtaVij / 100)
            End If

            lCONCEPTOS.Item("PROIV").Total = lProvIV
            lCONCEPTOS.Item("PROCV").Total = lProvCV
            ' PIMSP is the sum of items 1 to 8; PROIV and PROCV also keep items 6 and 8 on their
            ' own.
            lCONCEPTOS.Item("PIMSP").Total = lprovision + lExcedente + lProvPensJub + lPrestEx2 + lProvRiesgo + lProvIV + lProvGuard + lProvCV

        Catch ex As System.Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lDiasAus As Integer
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc

        Try
            gTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            ' DAUS is rounded to Integer, so fractional absence days after SEPD scaling count as
            ' whole days.
            lDiasAus = lCONCEPTOS.Item("DAUS").Total
            ' Five percent of integrated salary per non-absent day; 200 per day over 15 days with
            ' 2 absences gives 200 * 13 * 0.05 = 130.
            lCONCEPTOS.Item("PINFP").Total = gTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - lDiasAus) * 0.05
        Catch ex As System.Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    '===============================================================================
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lAntig As Integer
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDiasAguinaldo As Integer
        Dim lProvisionAguinaldo As Double
        Dim lDatos() As DataRow

        Try
            lCONCEPTOS = mCONCEPTOS
            ' Completed years at the period end, plus 1. For example, hired in December with the
            ' period ending the next January gives 0 + 1 = 1.
            lAntig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            lAntig += 1

            lProvisionAguinaldo = 0
            ' The bonus-days row is matched by the worker's factor type and the seniority value
            ' compared as text.
            lDatos = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntig & "'")
            If lDatos.Length > 0 Then
                lDiasAguinaldo = lDatos(0)("dias_aguinaldo")
                ' The annual bonus days are prorated over 365 by payroll plus pending days; 15
                ' bonus days, 15 days and a daily salary of 100 give about 61.64.
                lProvisionAguinaldo = ((lDiasAguinaldo / 365) * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            ' PROAG is always overwritten, with 0 when no matching row exists.
            lCONCEPTOS.Item("PROAG").Total = lProvisionAguinaldo

        Catch ex As System.Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
