' Calculates payroll concepts for one worker, each method working on the concept collection it is
' given, keyed by concept code. Each method reads the captured inputs of its concept (Capturado,
' Cap1, Cap2, Cap3) and the worker's daily wage, sets Total, and splits it into Exento and
' Gravado. Taxable or total amounts are added into the shared accumulators PGR1 and EXEN, and
' exempt amounts into EX10, EX17, EX18 or EX19. Because those accumulators use +=, each method
' must run once per calculation, and some methods read totals that earlier steps must already have
' filled (DVIG, DAUS, DVAC, DNOM, DPEND, and the exempt amounts of 10, 17 and 18). An exception
' shows a message box and leaves the collection partly updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports Minetra.General

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

#Region " HORAS EXTRAS "
    ''' <summary>
    ''' Fixed overtime 10C pays Cap1 units at double the hourly wage, with the hourly wage taken as
    ''' SueldoDiario / 7; for example, Cap1 3 with a daily wage of 700 gives 3 * 100 * 2 = 600. When
    ''' the concept is not captured, nothing here changes, including the accumulators.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dpEXENTO As Double
        Dim dpMONTOEXENTO As Double
        Dim dpEXENTOSD As Double
        Dim mPer As CLS_PERIODO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mTrab As CLS_TRABAJADORc

        Try

            mPer = mPERIODO
            oConceptos = mCONCEPTOS
            mTrab = mTRABAJADOR

            If oConceptos("10C").Capturado Then
                oConceptos("10C").Total = oConceptos("10C").Cap1 * (mTrab.SueldoDiario / 7) * 2
                ' Exento and Gravado are zeroed before the branches, so a zero Total leaves them
                ' at zero and adds nothing to EX10 or EXEN.
                oConceptos("10C").Exento = 0
                oConceptos("10C").Gravado = 0
                dpEXENTOSD = GetSalarioMinimo_(mTrab, mPer)
                ' The exempt cap is five minimum daily wages; with a minimum of 250 the cap is
                ' 1250.
                dpEXENTO = dpEXENTOSD * 5

                If oConceptos("10C").Total <> 0 Then

                    ' A worker paid at or below the minimum wage has the whole amount exempt.
                    If mTrab.SueldoDiario <= dpEXENTOSD Then
                        oConceptos("10C").Exento = oConceptos("10C").Total
                        oConceptos("10C").Gravado = 0
                    Else
                        ' Otherwise half is exempt up to the cap: a total of 600 gives 300 exempt
                        ' and 300 taxable, and a total of 3000 gives 1250 exempt and 1750 taxable.
                        If oConceptos("10C").Total / 2 <= dpEXENTO Then
                            oConceptos("10C").Exento = oConceptos("10C").Total / 2
                            oConceptos("10C").Gravado = oConceptos("10C").Total / 2
                        Else
                            oConceptos("10C").Exento = dpEXENTO
                            oConceptos("10C").Gravado = oConceptos("10C").Total - dpEXENTO
                        End If

                        ' This sums the exempt amounts already set on concepts 10, 17 and 18, so
                        ' those must be calculated before this method for the sum to include them.
                        dpMONTOEXENTO = oConceptos("10").Exento + oConceptos("17").Exento + oConceptos("18").Exento

                        If dpMONTOEXENTO > dpEXENTO Then oConceptos("10C").Exento = dpEXENTO - dpMONTOEXENTO
                    End If

                    ' The final exempt amount is accumulated into both EX10 and EXEN.
                    oConceptos("EX10").Total += oConceptos("10C").Exento
                    oConceptos("EXEN").Total += oConceptos("10C").Exento
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " NOMINAS Y CONCEPTOS "

    ''' <summary>
    ''' Takes Total from Cap1 only when captured; otherwise the Total already on concept 12 is kept.
    ''' The amount is fully taxable and is added to PGR1 on every call.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS

            If oConceptos("12").Capturado Then
                oConceptos("12").Total = oConceptos("12").Cap1
            End If

            oConceptos("PGR1").Total += oConceptos("12").Total
            oConceptos("12").Exento = 0
            oConceptos("12").Gravado = oConceptos("12").Total - oConceptos("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only workers of companies "001" to "005" get this concept. A captured non-zero Cap1 is used
    ''' as the amount. A captured zero Cap1 with Cap3 = 1, or no capture at all, triggers the
    ''' calculated amount; any other captured zero gives 0. The calculated amount is SueldoDiario *
    ''' 0.13 per qualifying day, capped at SalarioMinimoDf * 1.3 per day, and only for workers
    ''' flagged COMP_EJECUTIVA in the extra-data table.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TLAPSO As Double = 0
        Dim TREALES As Double = 0
        Dim iDIAS As Integer
        Dim dpTOTAL As Double
        Dim oPeriodo As CLS_PeRIODO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim dpSAL_MIN As Double
        Dim mTrab As CLS_TRABAJADORc
        Dim dr() As System.Data.DataRow
        Dim bl_c As Boolean = False
        Dim CompEjecutiva As Boolean
        Dim dpHorasPlena As Double
        Dim dpQuinquenioAnual As Double
        Dim dpQuinquenioConTope As Double
        Dim query As String
        Dim sClaveTipoTrab As String

        Try
            oPeriodo = mPERIODO
            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS
            dpSAL_MIN = gPARAMS02.SalarioMinimoDf
            iDIAS = oPeriodo.Dias
            dpTOTAL = 0

            ' Total is reset first, so workers of other companies, and workers of listed companies
            ' who leave early, end with a zero Total.
            oConceptos("13").Total = dpTOTAL

            If (mTrab.ClaveCompania.Trim() = "001" Or mTrab.ClaveCompania.Trim() = "002" Or mTrab.ClaveCompania.Trim() = "003" Or mTrab.ClaveCompania.Trim() = "004" Or
                mTrab.ClaveCompania.Trim() = "005") Then
                If mCONCEPTOS("13").Capturado Then

                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        dpTOTAL = mCONCEPTOS("13").Total
                    Else
                        If mCONCEPTOS("13").Cap3 = 1 Then
                            bl_c = True
                        Else
                            dpTOTAL = 0
                            mCONCEPTOS("13").Total = dpTOTAL
                        End If
                    End If
                Else
                    bl_c = True
                End If

                If bl_c Then

                    '--- CALCULO COMPENSACIÓN POR EJECUTIVA
                    dr = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTrab.Clave.Trim.Replace("'", "''") & "'")

                    ' Only the first matching row counts; no row, or a DBNull flag, means the
                    ' worker does not qualify, and dpTOTAL stays 0.
                    CompEjecutiva = False
                    If dr.Length > 0 Then
                        CompEjecutiva = IIf(Not IsDBNull(dr(0)("COMP_EJECUTIVA")), dr(0)("COMP_EJECUTIVA"), False)
                    End If

                    If CompEjecutiva Then

                        ' The exclusion list is wrapped in commas with spaces removed, so only
                        ' whole codes match: "10, 20" becomes ",10,20,", where department "2"
                        ' (",2,") is not found. A match exits before Exento and Gravado are set,
                        ' leaving Total at 0.
                        If mTrab.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTrab.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function

                        If mTrab.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTrab.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        dpHorasPlena = oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("SEPD").Total 'd_plena_tre

                        TLAPSO = oConceptos("DVAC").Total + oConceptos("DIASC").Total + oConceptos("DPEND").Total 'd_tlapso

                        TREALES = oConceptos("DAUS").Total 'taus

                        ' The day count is DVIG + (DVAC + DIASC + DPEND) - DAUS, and DIASO is
                        ' added on the next line; with DVIG 15, DAUS 2, DIASO 1 and the other
                        ' counts 0, the result is 14 days.
                        dpHorasPlena = oConceptos("DVIG").Total + TLAPSO - TREALES

                        dpHorasPlena = dpHorasPlena + oConceptos("DIASO").Total

                        ' A negative day count is clamped to 0, which makes the amount 0.
                        If dpHorasPlena <= 0 Then
                            dpHorasPlena = 0
                        End If

                        dpQuinquenioAnual = 0.13
                        ' The cap simplifies to minimum wage * 1.3 * days; with a minimum of 250
                        ' and 14 days it is 4550, while a daily wage of 500 gives 500 * 0.13 * 14
                        ' = 910, which stays below the cap.
                        dpQuinquenioConTope = dpSAL_MIN * 10 * 30 * 0.13 / 30 * dpHorasPlena

                        dpTOTAL = mTrab.SueldoDiario * 0.13 * dpHorasPlena

                        If dpTOTAL > dpQuinquenioConTope Then
                            dpTOTAL = dpQuinquenioConTope
                        End If

                        ' Cap2 keeps the calculated amount next to Total.
                        oConceptos("13").Cap2 = dpTOTAL
                        oConceptos("13").Total = dpTOTAL

                    End If

                End If

                ' The whole amount is taxable. On the captured path dpTOTAL equals Cap1, and on
                ' the zero path it is 0. Unlike concepts 12, 13A and 14, this concept is not added
                ' to PGR1.
                oConceptos("13").Exento = 0
                oConceptos("13").Gravado = dpTOTAL

            End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as concept 12: Cap1 when captured, otherwise the existing Total, fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS

            If oConceptos("13A").Capturado Then
                oConceptos("13A").Total = oConceptos("13A").Cap1
            End If

            oConceptos("PGR1").Total += oConceptos("13A").Total
            oConceptos("13A").Exento = 0
            oConceptos("13A").Gravado = oConceptos("13A").Total - oConceptos("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike concepts 12 and 13A, Cap1 replaces Total whenever it is non-zero, whether or not the
    ''' concept is captured; a zero Cap1 keeps the existing Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS

            If oConceptos("14").Cap1 <> 0 Then oConceptos("14").Total = oConceptos("14").Cap1
            oConceptos("PGR1").Total += oConceptos("14").Total
            oConceptos("14").Exento = 0
            oConceptos("14").Gravado = oConceptos("14").Total - oConceptos("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region " NOMINAS DOBLES "

    ''' <summary>
    ''' Pays Cap1 days at twice the daily wage plus a flat Cap2 amount. For example, 2 days at a
    ''' wage of 400 gives 1600, and a Cap2 of 100 brings it to 1700. A captured zero Cap1 leaves
    ''' only Cap2, while an uncaptured concept still multiplies Cap1. The amount is fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS

        Try

            oConceptos = mCONCEPTOS

            If oConceptos("15").Capturado Then
                If oConceptos("15").Cap1 <> 0 Then
                    oConceptos("15").Total = oConceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    oConceptos("15").Total = 0
                End If
            Else
                oConceptos("15").Total = oConceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            oConceptos("15").Total += oConceptos("15").Cap2
            oConceptos("PGR1").Total += oConceptos("15").Total

            oConceptos("15").Exento = 0
            oConceptos("15").Gravado = oConceptos("15").Total - oConceptos("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured non-zero Cap1 counts days at the daily wage; a captured zero Cap1 takes the Cap2
    ''' amount; an uncaptured concept keeps its existing Total. The amount is fully exempt and is
    ''' added to neither PGR1 nor EXEN.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS

        Try

            With mTRABAJADOR
                oConceptos = mCONCEPTOS
                If oConceptos("16").Capturado Then
                    If oConceptos("16").Cap1 <> 0 Then
                        oConceptos("16").Total = oConceptos("16").Cap1 * .SueldoDiario
                    Else
                        oConceptos("16").Total = oConceptos("16").Cap2
                    End If
                End If
                oConceptos("16").Exento = oConceptos("16").Total
                oConceptos("16").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total starts from Cap1; Cap2 is always added on top, even to an existing
    ''' uncaptured Total. The result is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS

            If oConceptos("16A").Capturado Then
                oConceptos("16A").Total = oConceptos("16A").Cap1
            End If

            oConceptos("16A").Total += oConceptos("16A").Cap2
            oConceptos("PGR1").Total += oConceptos("16A").Total

            oConceptos("16A").Exento = 0
            oConceptos("16A").Gravado = oConceptos("16A").Total - oConceptos("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same Cap1-plus-Cap2 pattern as 16A, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS

            If oConceptos("16B").Capturado Then
                oConceptos("16B").Total = oConceptos("16B").Cap1
            End If

            oConceptos("16B").Total += oConceptos("16B").Cap2
            oConceptos("PGR1").Total += oConceptos("16B").Total

            oConceptos("16B").Exento = 0
            oConceptos("16B").Gravado = oConceptos("16B").Total - oConceptos("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same Cap1-plus-Cap2 pattern as 16A, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS

            If oConceptos("17B").Capturado Then
                oConceptos("17B").Total = oConceptos("17B").Cap1
            End If

            oConceptos("17B").Total += oConceptos("17B").Cap2
            oConceptos("PGR1").Total += oConceptos("17B").Total

            oConceptos("17B").Exento = 0
            oConceptos("17B").Gravado = oConceptos("17B").Total - oConceptos("17B").Exento

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays Cap1 days at double the daily wage plus a flat Cap2 amount, and the whole total goes
    ''' into PGR1. Half the total is exempt, capped at five minimum wages when Cap1 is below 2 and
    ''' at ten otherwise. With a minimum of 250 and a wage of 500, Cap1 1 gives a total of 1000 and
    ''' 500 exempt; Cap1 3 gives 3000 and 1500 exempt, under the 2500 cap.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim dpSAL_MIN As Double
        Dim mPer As CLS_PERIODO
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS
            mPer = mPERIODO
            dpSAL_MIN = GetSalarioMinimo_(mTrab, mPer)

            oConceptos("17").Total = oConceptos("17").Cap1 * (mTrab.SueldoDiario) * 2 + oConceptos("17").Cap2
            oConceptos("PGR1").Total += oConceptos("17").Total

            oConceptos("17").Exento = 0

            If oConceptos("17").Cap1 < 2 Then
                If oConceptos("17").Total / 2 > dpSAL_MIN * 5 Then
                    oConceptos("17").Exento = dpSAL_MIN * 5
                Else
                    oConceptos("17").Exento = oConceptos("17").Total / 2
                End If
            Else
                If oConceptos("17").Total / 2 > dpSAL_MIN * 10 Then
                    oConceptos("17").Exento = dpSAL_MIN * 10
                Else
                    oConceptos("17").Exento = oConceptos("17").Total / 2
                End If
            End If

            ' EX17 is assigned rather than accumulated, so it always holds this concept's current
            ' exempt amount.
            oConceptos("EX17").Total = oConceptos("17").Exento
            oConceptos("17").Gravado = oConceptos("17").Total - oConceptos("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as concept 17: double pay for Cap1 days plus Cap2, half exempt with a five or ten
    ''' minimum-wage cap chosen by whether Cap1 is below 2, and the exempt amount assigned to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim dpSAL_MIN As Double
        Dim mPer As CLS_PERIODO
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS
            mPer = mPERIODO
            dpSAL_MIN = GetSalarioMinimo_(mTrab, mPer)

            oConceptos("18").Total = oConceptos("18").Cap1 * (mTrab.SueldoDiario) * 2 + oConceptos("18").Cap2
            oConceptos("PGR1").Total += oConceptos("18").Total

            oConceptos("18").Exento = 0

            If oConceptos("18").Cap1 < 2 Then
                If oConceptos("18").Total / 2 > dpSAL_MIN * 5 Then
                    oConceptos("18").Exento = dpSAL_MIN * 5
                Else
                    oConceptos("18").Exento = oConceptos("18").Total / 2
                End If
            Else
                If oConceptos("18").Total / 2 > dpSAL_MIN * 10 Then
                    oConceptos("18").Exento = dpSAL_MIN * 10
                Else
                    oConceptos("18").Exento = oConceptos("18").Total / 2
                End If
            End If

            oConceptos("EX18").Total = oConceptos("18").Exento
            oConceptos("18").Gravado = oConceptos("18").Total - oConceptos("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs only when DVIG - DAUS is non-zero, so those day totals must be set beforehand. The
    ''' exempt part is capped at one minimum wage per Sunday counted, and only the taxable excess is
    ''' added to PGR1. For example, 2 Sundays at a wage of 400 with a rate of 0.25 give 200, which
    ''' is below 2 * 250 and so is entirely exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dpPLENA As Double
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim dpSAL_MIN As Double
        Dim mPer As CLS_PERIODO
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            mPer = mPERIODO
            oConceptos = mCONCEPTOS

            dpPLENA = oConceptos("DVIG").Total - oConceptos("DAUS").Total 'd_plena_tre

            If dpPLENA <> 0 Then

                ' Inputs are checked in priority order: an explicit Cap3 rate, then a Cap2 Sunday
                ' count at the parameter rate, then a Cap1 Sunday count. A captured concept whose
                ' three inputs are all zero changes nothing.
                If oConceptos("19").Cap1 <> 0 Or oConceptos("19").Cap2 <> 0 Or oConceptos("19").Cap3 <> 0 Or oConceptos("19").Capturado Then

                    If oConceptos("19").Cap3 <> 0 Then

                        oConceptos("19").Total = oConceptos("19").Cap2 * mTrab.SueldoDiario * oConceptos("19").Cap3
                        dpSAL_MIN = GetSalarioMinimo_(mTrab, mPer)

                        ' On the Cap3 path, Cap2 still supplies the Sunday count used for both the
                        ' amount and the exempt cap.
                        If oConceptos("19").Total > dpSAL_MIN * oConceptos("19").Cap2 Then
                            oConceptos("EX19").Total = dpSAL_MIN * oConceptos("19").Cap2
                            oConceptos("PGR1").Total += (oConceptos("19").Total - (dpSAL_MIN * oConceptos("19").Cap2))
                            oConceptos("19").Exento = dpSAL_MIN * oConceptos("19").Cap2
                            oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                        Else
                            oConceptos("EX19").Total = oConceptos("19").Total
                            oConceptos("19").Exento = oConceptos("19").Total
                            oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                        End If

                    ElseIf oConceptos("19").Cap2 <> 0 Then

                        oConceptos("19").Total = oConceptos("19").Cap2 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical
                        dpSAL_MIN = GetSalarioMinimo_(mTrab, mPer)

                        If oConceptos("19").Total > dpSAL_MIN * oConceptos("19").Cap2 Then
                            oConceptos("EX19").Total = dpSAL_MIN * oConceptos("19").Cap2
                            oConceptos("PGR1").Total += (oConceptos("19").Total - (dpSAL_MIN * oConceptos("19").Cap2))
                            oConceptos("19").Exento = dpSAL_MIN * oConceptos("19").Cap2
                            oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                        Else
                            oConceptos("EX19").Total = oConceptos("19").Total
                            oConceptos("19").Exento = oConceptos("19").Total
                            oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                        End If

                    ElseIf oConceptos("19").Cap1 <> 0 Then

                        ' The worker-type, department and position exclusions and the Sunday
                        ' rest-day check apply only on the Cap1 path. Exiting here also skips the
                        ' EXEN update at the end of the method.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTrab.TipoTrabajador.Trim & ",") Then Exit Function

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTrab.ClaveDepartamento.Trim & ",") Then Exit Function

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTrab.ClavePuesto.Trim & ",") Then Exit Function

                        If mTrab.Descanso1.Trim = "DOMINGO" Or mTrab.Descanso2.Trim = "DOMINGO" Then Exit Function

                        oConceptos("19").Total = oConceptos("19").Cap1 * mTrab.SueldoDiario * gPARAMS02.PrimaDominical
                        dpSAL_MIN = GetSalarioMinimo_(mTrab, mPer)

                        If oConceptos("19").Total > dpSAL_MIN * oConceptos("19").Cap1 Then
                            oConceptos("EX19").Total = dpSAL_MIN * oConceptos("19").Cap1
                            oConceptos("PGR1").Total += (oConceptos("19").Total - (dpSAL_MIN * oConceptos("19").Cap1))
                            oConceptos("19").Exento = dpSAL_MIN * oConceptos("19").Cap1
                            oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                        Else
                            oConceptos("EX19").Total = oConceptos("19").Total
                            oConceptos("19").Exento = oConceptos("19").Total
                            oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                        End If

                    End If

                End If

            End If

            ' EX19 is added to EXEN even when no branch ran, so any value EX19 already held is
            ' added as well.
            oConceptos("EXEN").Total += oConceptos("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured non-zero Cap1 pays those days and copies the count into DVAC.Cap1. A captured
    ''' zero Cap1 uses the Cap2 amount. Without capture, the days come from DVAC.Total and are
    ''' stored in Cap1. The amount is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim dpTOTAL As Integer
        Dim sPL As String
        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR
            oConceptos = mCONCEPTOS

            If oConceptos("20").Capturado Then

                If oConceptos("20").Cap1 <> 0 Then
                    oConceptos("20").Total = oConceptos("20").Cap1 * (mTrab.SueldoDiario)
                    oConceptos("DVAC").Cap1 = oConceptos("20").Cap1
                Else
                    oConceptos("20").Total = oConceptos("20").Cap2
                End If

            Else

                ' A DVAC total of zero or less leaves the existing concept-20 Total unchanged.
                If oConceptos("DVAC").Total > 0 Then
                    oConceptos("20").Total = mTrab.SueldoDiario * oConceptos("DVAC").Total
                    oConceptos("20").Cap1 = oConceptos("DVAC").Total
                End If

            End If

            oConceptos("PGR1").Total += oConceptos("20").Total
            oConceptos("20").Exento = 0
            oConceptos("20").Gravado = oConceptos("20").Total - oConceptos("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Accrues vacation pay for the payroll days: the yearly vacation days for the worker's
    ''' anniversary year are divided by 365 and multiplied by (DNOM + DPEND + an optional extra day)
    ''' and the daily wage. For example, 12 days gives 12 / 365 ≈ 0.03288, and with 15 days paid at
    ''' a wage of 500 the total is ≈ 246.58.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim iAniversario As Integer
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim bl_vaconfianza As Integer
        Dim iDiasDelMes As Integer
        Dim mPer As CLS_PERIODO
        Dim pDiasVacas As Integer
        Dim PrimaVaca As Double
        Dim iDiasVaca As Double
        Dim dr() As System.Data.DataRow
        Dim mTrab As CLS_TRABAJADORc

        Try
            oConceptos = mCONCEPTOS
            mTrab = mTRABAJADOR
            mPer = mPERIODO
            iDiasDelMes = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))

            bl_vaconfianza = 0
            ' The extra day is added only when the month has 31 days, the period category starts
            ' with "Q", the period closes the month, the worker type starts with "C", and
            ' PagoConfianza is on.
            If iDiasDelMes = 31 And Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin And Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                bl_vaconfianza = 1
            End If

            ' Completed years plus one gives the anniversary year being worked. Hired in November
            ' and paid for a period ending in March five calendar years later gives 4 + 1 = 5.
            iAniversario = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Rows are matched on worker type and anniversary year; when no row matches, the
            ' fraction stays 0, giving a zero Total, while concept 21 is still marked captured.
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & iAniversario & "'")

            pDiasVacas = 0
            PrimaVaca = 0
            iDiasVaca = 0
            If dr.Length > 0 Then
                pDiasVacas = dr(0)("dias_vacaciones")
                PrimaVaca = dr(0)("porcentaje_prima")
                ' pDiasVacas is an Integer, but dividing with / gives a Double, so the fraction is
                ' not truncated to 0.
                iDiasVaca = pDiasVacas / 365
            End If

            ' The same daily fraction is handed to concept 21 and marked captured, so anything
            ' that later reads concept 21 treats it as entered.
            oConceptos("21").Cap1 = iDiasVaca
            oConceptos("21").Capturado = True

            oConceptos("20A").Cap1 = iDiasVaca
            oConceptos("20A").Total = iDiasVaca * (oConceptos("DNOM").Total + oConceptos("DPEND").Total + bl_vaconfianza) * mTrab.SueldoDiario
            oConceptos("20A").Exento = 0
            ' The whole amount is taxable, and unlike concept 20 it is not added to PGR1.
            oConceptos("20A").Gravado = oConceptos("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function

#End Region

End Class
