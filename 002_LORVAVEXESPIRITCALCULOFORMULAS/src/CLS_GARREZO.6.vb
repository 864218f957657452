' Computes the totals of concepts 52 to 59 for one worker and one period by reading and writing
' entries of a shared concept collection keyed by code. Results are delivered only through each
' entry's Total or Saldo, and no method assigns a return value. Most methods let a captured amount
' (Capturado with Cap1, Cap2 or Cap3) override the formula. The formulas read global parameters in
' gPARAMS02 and global tables: rate rows, absences, incapacities and a discount range table. Some
' methods read totals written by others, so d_53 must run before d_53B and d_52 before d_55. Each
' method catches its own exceptions, shows them in a message box and leaves any totals already
' written in place.
Imports System.Windows.Forms
Imports MinetraCore.ERRORES
Imports MinetraCore.FUNCIONES_GENERALES
Imports MinetraLogic.OpFunctionsClass
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_GARREZO
    Implements I_FORMULARIO

#Region "LISTADO DE CALCULOS PARA REEF 28"



    ''' <summary>
    ''' Concept 52 total for the period. A captured amount wins: the first non-zero of Cap1, Cap2
    ''' and Cap3 is taken, or zero when all three are zero. Otherwise the total is built from the
    ''' integrated salary and the period's rate row of dbPORCIMSS. Errors are shown in a message box.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_52_Imss
        ' On any exception the function stops where it failed, so some totals may be written and
        ' others not.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCveCompania As String = ""
            Dim mTRABAJADOR_TMP As CLS_TRABAJADORc
            Dim mPERIODO_TMP As CLS_PERIODO
            Dim gdtCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS

            gdtCOL_CONCEPTO = mCONCEPTOS : mPERIODO_TMP = mPERIODO : mTRABAJADOR_TMP = mTRABAJADOR
            Dim SueldoMinimoZona, ImporteUMA As Double

            ' Both values come from the same choice: the daily UMA when concept 52 has AplicaUma
            ' "SI", otherwise the minimum wage. IIf evaluates both arguments before choosing.
            ImporteUMA = IIf(gdtCOL_CONCEPTO("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            SueldoMinimoZona = IIf(gdtCOL_CONCEPTO("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasdelMesNominal = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim DiasEnfermedadMaternidad, Dias_CtaInd, Dias_Moto, IncapacidadPersona, FactorObrero As Integer, FactorPatronAux, FactorObreroAux As Double, PrimaRgoTrabajo As Integer

            ' Every concept code read here must exist in the collection; a missing key throws and
            ' is reported by the Catch.
            DiasEnfermedadMaternidad = gdtCOL_CONCEPTO("DVIG").Total + gdtCOL_CONCEPTO("DPXP").Total

            mCONCEPTO = mCONCEPTOS.Item("52")

            ' A captured concept keeps the first non-zero capture, checked in the order Cap1,
            ' Cap2, Cap3, and never reaches the formula below.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                ' The floor always uses the minimum wage, whatever AplicaUma says. With a minimum
                ' of 100 the floor is 104.52, so an integrated salary of 104 sets the total to 0
                ' and leaves the function.
                If mTRABAJADOR_TMP.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS.Item("52").Total = 0
                    ' This early exit also skips the reset of 52A further down.
                    Exit Function
                End If

                Dim dv As Double
                Dim dpt As Double
                Dim Patron1, Patron2, Patron3, Obrero As Double

                dv = (gdtCOL_CONCEPTO("DVAC").Total * gdtCOL_CONCEPTO("21").Total + gdtCOL_CONCEPTO("30").Total) / 365
                dpt = (gdtCOL_CONCEPTO("10").Total + gdtCOL_CONCEPTO("19").Total + gdtCOL_CONCEPTO("18").Total + gdtCOL_CONCEPTO("17").Total + gdtCOL_CONCEPTO("45").Total) / mTRABAJADOR_TMP.DiasTrabajados

                Dim sbc As Double

                ' The integrated salary is the base for every fee below.
                sbc = mTRABAJADOR.SueldoIntegrado

                ' Only the first row is used, which is the one with the latest FECHA not after the
                ' period's start date.
                Dim filas As DataRow() = CType(dbPORCIMSS, DataTable).Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                Dim Cuota_Patronal_Fija, PorcentajeCuotaPatronal2, PorcentajeCuotaPatronal3, PorcentajeCuotaObrero, CuotaPatronalTresSm As Double


                ' With no row on or before the period start, every rate stays 0 and the total
                ' comes out 0.
                If filas.Length > 0 Then
                    Dim _fila As DataRow = filas(0)
                    ' A DBNull column counts as 0.
                    Cuota_Patronal_Fija = IIf(Not IsDBNull(_fila.Item("cpt")), _fila.Item("cpt"), 0)
                    PorcentajeCuotaPatronal2 = IIf(Not IsDBNull(_fila.Item("pdt")), _fila.Item("pdt"), 0)
                    PorcentajeCuotaPatronal3 = IIf(Not IsDBNull(_fila.Item("crpt")), _fila.Item("crpt"), 0)
                    PorcentajeCuotaObrero = IIf(Not IsDBNull(_fila.Item("ivt")), _fila.Item("ivt"), 0)

                    CuotaPatronalTresSm = IIf(Not IsDBNull(_fila.Item("cvt")), _fila.Item("cvt"), 0)

                    ' PrimaRgoTrabajo and FactorObrero are Integer variables, so a fractional
                    ' table value is rounded when stored. Both are used as a number of base units
                    ' that caps the salary further down.
                    PrimaRgoTrabajo = IIf(Not IsDBNull(_fila.Item("cvst")), _fila.Item("cvst"), 0)
                    FactorObrero = IIf(Not IsDBNull(_fila.Item("ivst")), _fila.Item("ivst"), 0)

                End If

                ' Dias_CtaInd is the sum of days from DVIG, DPEND, DVAC and DPXP. Dias_Moto (DAUS)
                ' is added only to the three fees that follow, not to the two capped fees.
                Dias_CtaInd = gdtCOL_CONCEPTO("DVIG").Total + gdtCOL_CONCEPTO("DPEND").Total + gdtCOL_CONCEPTO("DVAC").Total + gdtCOL_CONCEPTO("DPXP").Total
                Dias_Moto = gdtCOL_CONCEPTO("DAUS").Total
                IncapacidadPersona = gdtCOL_CONCEPTO("DINCAP").Total

                ' Only the part of the salary above three base units is charged. With sbc 500,
                ' base 100, rate 1.1 and 15 days: (500 - 300) * 0.011 * 15 = 33. A salary under
                ' 300 gives a negative value that is clamped to 0.
                Patron1 = (sbc - SueldoMinimoZona * 3) * (Cuota_Patronal_Fija / 100) * (Dias_CtaInd + Dias_Moto)
                If Patron1 < 0 Then Patron1 = 0

                ' These two fees apply their rate to the whole salary for the same days as
                ' Patron1.
                Patron2 = sbc * (PorcentajeCuotaPatronal2 / 100) * (Dias_CtaInd + Dias_Moto)
                Patron3 = sbc * (PorcentajeCuotaPatronal3 / 100) * (Dias_CtaInd + Dias_Moto)

                ' The salary is capped at FactorObrero base units. With FactorObrero 25 and base
                ' 100 the cap is 2500, so an sbc of 3000 is charged as 2500 and an sbc of 2000 as
                ' 2000.
                If mTRABAJADOR.SueldoIntegrado >= FactorObrero * SueldoMinimoZona Then
                    FactorPatronAux = SueldoMinimoZona * (FactorObrero) * (PorcentajeCuotaObrero / 100) * (Dias_CtaInd)

                Else
                    FactorPatronAux = (mTRABAJADOR.SueldoIntegrado) * (PorcentajeCuotaObrero / 100) * (Dias_CtaInd)
                End If

                ' Same cap scheme as above, using PrimaRgoTrabajo as the number of base units and
                ' the cvt rate.
                If mTRABAJADOR.SueldoIntegrado >= PrimaRgoTrabajo * SueldoMinimoZona Then
                    FactorObreroAux = SueldoMinimoZona * (PrimaRgoTrabajo) * (CuotaPatronalTresSm / 100) * (Dias_CtaInd)

                Else
                    FactorObreroAux = (mTRABAJADOR.SueldoIntegrado) * (CuotaPatronalTresSm / 100) * (Dias_CtaInd)
                End If

                If Patron1 < 0 Then
                    Patron1 = 0
                End If

                ' The total is the sum of the five parts, and 52A is set to 0 only on this
                ' computed path.
                mCONCEPTOS("52").Total = Patron1 + Patron2 + Patron3 + FactorPatronAux + FactorObreroAux
                mCONCEPTOS("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Not captured: 53 is the sum of 45 and 45A. Captured with a non-zero Cap1: that amount goes
    ''' to 53 and also overwrites the total of 45. Captured with Cap1 = 0: both totals stay as they
    ''' were.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_53_VALES_DESPENSA_
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total + .Item("45A").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the total of 53, so it depends on d_53 having run first. A captured 53B takes Cap1
    ''' even when it is 0. Otherwise 53B is set to 1 only at month end with a non-zero 53, and is
    ''' left unchanged in every other case.
    ''' </summary>
    Public Function d_53B_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_53B_VALES_DESPENSA_
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                Else
                    If mPERIODO.IsMesFin = True And .Item("53").Total <> 0 Then
                        .Item("53B").Total = 1
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Not captured: 54 and 54A both copy the total of 42. Captured with a non-zero Cap1: that
    ''' amount goes to both. Captured with Cap1 = 0: nothing changes.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_54_FONDO_AHORRO_
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Only the presence of the annual 54 entry is checked, although 54A and 54B
                    ' are read as well.
                    If mANUALES("54") IsNot Nothing Then
                        ' Division binds before subtraction, so only the 54B accumulation is
                        ' halved. With annual 1000, current 100 and 54B 400 the balance is 1000 +
                        ' 100 - 200 = 900.
                        .Item("54").Saldo = mANUALES("54").AcumuladoAnual + .Item("54").Total - mANUALES("54B").AcumuladoAnual / 2
                        .Item("54A").Saldo = mANUALES("54A").AcumuladoAnual + .Item("54A").Total - mANUALES("54B").AcumuladoAnual / 2
                    Else
                        ' With no annual history the balance equals this period's total.
                        .Item("54").Saldo = .Item("54").Total
                        .Item("54A").Saldo = .Item("54A").Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The computed path passes the totals of PERC, 51, 51A, 52, 51B and NOGR to
    ''' CalculaPensionAlimenticia, so those concepts must already hold this period's values. A
    ''' captured 55 takes Cap1 even when it is 0.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_55_PENSION_ALIMENTICIA_
        Dim mTRABAJADOR_TMP As CLS_TRABAJADORc
        Dim mPERIODO_TMP As CLS_PERIODO
        Dim gdtCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim Porcentaje As Double

        Try
            mTRABAJADOR_TMP = mTRABAJADOR : gdtCOL_CONCEPTO = mCONCEPTOS : mPERIODO_TMP = mPERIODO
            If gdtCOL_CONCEPTO("55").Capturado Then
                gdtCOL_CONCEPTO("55").Total = gdtCOL_CONCEPTO("55").Cap1
            Else
                ' --------------------------- S  E  C  C  I  O  N   C  O  N  C  E  P  T  O  S   F  A  L  T  A  N  T  E  S ---------------------------
                mTRABAJADOR_TMP.LoadKardexBasico()

                gdtCOL_CONCEPTO("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR_TMP.ClaveCompania,
                                                                      mTRABAJADOR_TMP.Clave,
                                                                      mPERIODO_TMP.TipoNomina,
                                                                      mPERIODO_TMP.Clave,
                                                                      gdtCOL_CONCEPTO("PERC").Total,
                                                                      gdtCOL_CONCEPTO("51").Total,
                                                                      gdtCOL_CONCEPTO("51A").Total,
                                                                      gdtCOL_CONCEPTO("52").Total,
                                                                      0,
                                                                      0,
                                                                      0,
                                                                      0,
                                                                      gdtCOL_CONCEPTO("51B").Total,
                                                                      0,
                                                                      gdtCOL_CONCEPTO("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_56_CreditoInfonavit
        Dim mTRABAJADOR_TMP As CLS_TRABAJADORc, gdtCOL_CONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mPERIODO_TMP As CLS_PERIODO
        Dim Almacen_ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim DiasBimestre As Double
        Dim DiasTrabaja As Double
        Dim DiasTrabajaMes As Double
        Dim DiasdelMesNominal As Double
        Dim Factor_infonaviD As DataRow()
        Dim UMA As Double
        Dim mUMA As Double
        Dim sbcinf As Double
        Dim infonavitdiasBim As Double
        Dim incapacidad As Double = 0
        Dim DiasPeriodo As Double
        Dim DiasFaltas As Integer = 0
        Dim DiasIncapacidad As Integer = 0
        Dim tmpCreditos As Double = 0
        Dim dtFalta As DataRow()
        Dim Sql As String
        Dim dtIncapa As DataRow()
        Dim result As Boolean = False

        Try
            mTRABAJADOR_TMP = mTRABAJADOR : gdtCOL_CONCEPTO = mCONCEPTOS : mPERIODO_TMP = mPERIODO : Almacen_ANUALES = mANUALES
            ' DiasBimestre is taken from the period and then fixed at 15. The value is only used
            ' by the TipoCredito 3 path that has no FactorSubcidio.
            DiasBimestre = mPERIODO_TMP.Dias
            DiasBimestre = 15
            DiasdelMesNominal = DateTime.DaysInMonth(mPERIODO_TMP.FechaInicial.Year, mPERIODO_TMP.FechaInicial.Month)

            DiasPeriodo = 0


            Dim mx = mCONCEPTOS.Item("DVIG").Total
            Dim mxDec = mCONCEPTOS.Item("DVIG").Total - Math.Round(mx, 0)
            ' The DVIG days are rounded to an Integer with Math.Round, which rounds halves to
            ' even: 14.5 gives 14 and 15.5 gives 16. The rounded value is the base day count for
            ' the percentage and per-day formulas.
            Dim mInt As Integer = Math.Round(mx, 0)

            ' Days are counted inclusively from the credit start to the period end. A start on day
            ' 10 with an end on day 15 gives 6. The later branches recompute this value.
            If mTRABAJADOR_TMP.FechaIniciaCredito >= mPERIODO_TMP.FechaInicial And mTRABAJADOR_TMP.FechaIniciaCredito <= mPERIODO_TMP.FechaFinal Then
                DiasPeriodo = DateDiff(DateInterval.Day, (mTRABAJADOR_TMP.FechaIniciaCredito), mPERIODO_TMP.FechaFinal) + 1
            End If

            With mTRABAJADOR_TMP


                ' A captured 56 takes Cap1 and skips the formula, including the insurance addition
                ' at bimester end.
                If mCONCEPTOS.Item("56").Capturado Then
                    mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap1
                Else

                    ' A Tipo_mov_infonavit of 1 sets the total to 0. Every other value goes
                    ' through the credit formulas.
                    If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then

                        ' Each absence row of type F, S, P or X in the cutoff range counts as one
                        ' day. Incapacities are counted the same way below.
                        Sql = "(cve146='" & .Clave & "') and (fha194>='" & Format(mPERIODO_TMP.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_TMP.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        dtFalta = gdtFALTAS.Select(Sql)
                        DiasFaltas = dtFalta.Length
                        Sql = "(CLAVE_TRABAJADOR = '" & .Clave & "') and (fecha>='" & Format(mPERIODO_TMP.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO_TMP.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        dtIncapa = gdtINCAPACIDADES.Select(Sql)
                        DiasIncapacidad = dtIncapa.Length

                        ' result is True when the last movement is "A" or "R" and is dated inside
                        ' the period.
                        If (.UltimoMovimiento = "A" Or .UltimoMovimiento = "R") And (.FechaUltimoMov >= mPERIODO_TMP.FechaInicial And .FechaUltimoMov <= mPERIODO_TMP.FechaFinal) Then
                            result = True
                        End If

                        ' Types 1 and 4 are percentage credits. Grants dated on or before
                        ' 30/1/1998 take their percentage from the discount range table; later
                        ' grants use ValorCredito itself as the percentage.
                        If .TipoCredito = 1 Or .TipoCredito = 4 Then
                            If CDate(.FechaOtorgamiento) <= CDate("30/1/1998") Then
                                mUMA = IIf(gdtCOL_CONCEPTO("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The salary is expressed in multiples of the daily UMA or the
                                ' minimum wage, following the AplicaUma setting of 56, so it can
                                ' be matched against the ranges.
                                sbcinf = .SueldoIntegrado / mUMA
                                ' A row matches when the multiple is above Rango_inferior and at
                                ' most Rango_superior. With no matching row, incapacidad stays 0
                                ' and the total becomes 0.
                                Factor_infonaviD = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sbcinf & " AND Rango_superior >= " & sbcinf)

                                If Factor_infonaviD.Length() > 0 Then
                                    ' ValorCredito 20, 25 or 30 selects the column of the same
                                    ' name. Any other value is used directly as the percentage.
                                    If .ValorCredito = 20 Then
                                        incapacidad = Factor_infonaviD(0)("20%")

                                    ElseIf .ValorCredito = 25 Then
                                        incapacidad = Factor_infonaviD(0)("25%")
                                    ElseIf .ValorCredito = 30 Then
                                        incapacidad = Factor_infonaviD(0)("30%")
                                    Else
                                        incapacidad = .ValorCredito
                                    End If
                                End If

                                ' Percentage times salary times days over 100. With 20, an sbc of
                                ' 300 and 15 days: 20 * 300 * 15 / 100 = 900. Days are the rounded
                                ' DVIG plus DPEND, DVAC and DPXP.
                                mCONCEPTOS.Item("56").Total = incapacidad * (.SueldoIntegrado * (mInt + gdtCOL_CONCEPTO("DPEND").Total + gdtCOL_CONCEPTO("DVAC").Total + gdtCOL_CONCEPTO("DPXP").Total)) / 100

                            Else
                                mCONCEPTOS.Item("56").Total = .ValorCredito * (.SueldoIntegrado * (mInt + gdtCOL_CONCEPTO("DPEND").Total + gdtCOL_CONCEPTO("DVAC").Total + gdtCOL_CONCEPTO("DPXP").Total)) / 100

                            End If

                        ' Type 2 spreads twice ValorCredito over the bimester's Dias_Bim days.
                        ' With ValorCredito 600 and Dias_Bim 61 the daily amount is 1200 / 61 ≈
                        ' 19.67, and 15 days give about 295.08.
                        ElseIf .TipoCredito = 2 Then
                            ' A credit granted before the period uses the concept day count.
                            ' Otherwise only a credit starting inside the period is charged, and a
                            ' start outside the period leaves the total untouched.
                            If .FechaOtorgamiento < mPERIODO_TMP.FechaInicial Then
                                If DiasFaltas = 0 And DiasIncapacidad = 0 And result = False Then
                                    infonavitdiasBim = mTRABAJADOR.ValorCredito * 2 / mPERIODO_TMP.Dias_Bim
                                    mCONCEPTOS.Item("56").Total = (infonavitdiasBim) * (mInt + gdtCOL_CONCEPTO("DPEND").Total + gdtCOL_CONCEPTO("DVAC").Total + gdtCOL_CONCEPTO("DPXP").Total)
                                Else
                                    infonavitdiasBim = mTRABAJADOR.ValorCredito * 2 / mPERIODO_TMP.Dias_Bim
                                    mCONCEPTOS.Item("56").Total = (infonavitdiasBim) * (mInt + gdtCOL_CONCEPTO("DPEND").Total + gdtCOL_CONCEPTO("DVAC").Total + gdtCOL_CONCEPTO("DPXP").Total)
                                End If
                            Else
                                ' Charged days run from the credit start to the period end, minus
                                ' the absence and incapacity rows counted from the credit start to
                                ' the cutoff end.
                                If .FechaIniciaCredito >= mPERIODO_TMP.FechaInicial And .FechaIniciaCredito <= mPERIODO_TMP.FechaFinal Then
                                    DiasPeriodo = DateDiff(DateInterval.Day, (.FechaIniciaCredito), mPERIODO_TMP.FechaFinal) + 1
                                    DiasFaltas = 0
                                    DiasIncapacidad = 0
                                    Sql = "(cve146='" & .Clave & "') and (fha194>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_TMP.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                    dtFalta = gdtFALTAS.Select(Sql)
                                    DiasFaltas = dtFalta.Length
                                    Sql = "(CLAVE_TRABAJADOR = '" & .Clave & "') and (fecha>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO_TMP.FechaCorteFinal, "dd/MM/yyyy") & "')"
                                    dtIncapa = gdtINCAPACIDADES.Select(Sql)
                                    DiasIncapacidad = dtIncapa.Length
                                    DiasPeriodo = DiasPeriodo - (DiasIncapacidad + DiasFaltas)

                                    infonavitdiasBim = mTRABAJADOR.ValorCredito * 2 / mPERIODO_TMP.Dias_Bim
                                    mCONCEPTOS.Item("56").Total = (infonavitdiasBim) * DiasPeriodo
                                End If
                            End If

                        ' Type 3 scales the per-day amount by FactorSubcidio when that factor is
                        ' positive.
                        ElseIf .TipoCredito = 3 Then
                            If gPARAMS02.FactorSubcidio > 0 Then
                                tmpCreditos = gPARAMS02.FactorSubcidio
                                infonavitdiasBim = tmpCreditos * mTRABAJADOR.ValorCredito * 2 / mPERIODO_TMP.Dias_Bim
                                mCONCEPTOS.Item("56").Total = infonavitdiasBim * (mInt + gdtCOL_CONCEPTO("DPEND").Total + gdtCOL_CONCEPTO("DVAC").Total + gdtCOL_CONCEPTO("DPXP").Total)
                            Else
                                UMA = IIf(gdtCOL_CONCEPTO("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mCONCEPTOS.Item("56").Total = tmpCreditos * mTRABAJADOR.ValorCredito * 2 / mPERIODO_TMP.Dias_Bim * DiasBimestre
                            End If
                        Else
                            ' Any other credit type is charged only when the credit starts inside
                            ' the period, with the same start-date day count as type 2.
                            If .FechaIniciaCredito >= mPERIODO_TMP.FechaInicial And .FechaIniciaCredito <= mPERIODO_TMP.FechaFinal Then
                                DiasPeriodo = DateDiff(DateInterval.Day, (.FechaIniciaCredito), mPERIODO_TMP.FechaFinal) + 1
                                DiasFaltas = 0
                                DiasIncapacidad = 0
                                Sql = "(cve146='" & .Clave & "') and (fha194>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_TMP.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                dtFalta = gdtFALTAS.Select(Sql)
                                DiasFaltas = dtFalta.Length
                                Sql = "(CLAVE_TRABAJADOR = '" & .Clave & "') and (fecha>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO_TMP.FechaCorteFinal, "dd/MM/yyyy") & "')"
                                dtIncapa = gdtINCAPACIDADES.Select(Sql)
                                DiasIncapacidad = dtIncapa.Length
                                DiasPeriodo = DiasPeriodo - (DiasIncapacidad + DiasFaltas)
                                infonavitdiasBim = mTRABAJADOR.ValorCredito * 2 / mPERIODO_TMP.Dias_Bim
                                mCONCEPTOS.Item("56").Total = (infonavitdiasBim) * DiasPeriodo
                            End If
                        End If
                        ' At bimester end the insurance amount is added, but only when some credit
                        ' total was produced.
                        If mPERIODO_TMP.IsBimestreFin Then
                            If mCONCEPTOS.Item("56").Total > 0 Then
                                mCONCEPTOS.Item("56").Total += gPARAMS02.PolizaSeguroInfonavit
                            End If
                        End If
                    Else
                        mCONCEPTOS.Item("56").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3. When all three are
    ''' zero the total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_56A_AJUSTE_INFONAVIT_
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 wins when it is non-zero or when the concept is captured, so a captured 57 with Cap1 =
    ''' 0 becomes 0. Cap2 and Cap3 are tried next. With no non-zero capture the total is left as it
    ''' was.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_57_FONACOT_
        Try
            With mCONCEPTOS
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf .Item("57").Cap2 <> 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf .Item("57").Cap3 <> 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: Cap1, or 0 when Cap1 is 0. Not captured: the fixed monthly fee is charged only at
    ''' month end, for a CategoriaFactor of "S" with a positive 01 total. Otherwise the total is
    ''' unchanged.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_58_CUOTA_SINDICAL_
        Dim mCONCEPTOS_TMP As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_TMP As CLS_PERIODO

        Try
            mCONCEPTOS_TMP = mCONCEPTOS : mPERIODO_TMP = mPERIODO
            With mCONCEPTOS_TMP
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    If mPERIODO_TMP.IsMesFin Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("01").Total > 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The inscription fee applies once, to a worker with CategoriaFactor "S" who has no annual
    ''' PERC accumulation yet, was hired after the cutoff start and whose last movement is "A".
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_58A_CUOTA_INSCRIP_
        Dim mPERIODO_TMP As CLS_PERIODO
        Dim mCONCEPTOS_TMP, mANUALES_TMP As CLS_COLLECTION_CONCEPTOS

        Try
            mPERIODO_TMP = mPERIODO : mCONCEPTOS_TMP = mCONCEPTOS : mANUALES_TMP = mANUALES
            With mCONCEPTOS_TMP
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES_TMP.Item("PERC").AcumuladoAnual = 0 And mTRABAJADOR.FechaIngreso > mPERIODO_TMP.FechaCorteInicial And mTRABAJADOR.UltimoMovimiento = "A" Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike 58, there is no month-end check: a TipoTrabajador of "SA" with a positive 01 total is
    ''' charged the fixed 2.5 in every period.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_58B_CUOTA_EXTRAORDINARIA_
        'Sindicalizado Extraordinario

        Dim mCONCEPTOS_TMP As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_TMP As CLS_PERIODO

        Try
            mCONCEPTOS_TMP = mCONCEPTOS : mPERIODO_TMP = mPERIODO
            With mCONCEPTOS_TMP
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" And .Item("01").Total > 0 Then
                        .Item("58B").Total = 2.5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_59_COMEDOREMPLEADOS_
        Dim mCONCEPTOS_TMP As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_TMP As CLS_TRABAJADORc
        Dim mPERIODO_TMP As CLS_PERIODO
        Dim Dias As Integer
        Dim SELARIOMINIMO_GENERAL_DF As Double
        Dim SELARIOMINIMO_COMEDOR_DF As Double
        Dim UMA As Double


        Try
            mCONCEPTOS_TMP = mCONCEPTOS : mTRABAJADOR_TMP = mTRABAJADOR : mPERIODO_TMP = mPERIODO

            ' The base is the daily UMA or the minimum wage, following the AplicaUma setting of
            ' 59.
            UMA = IIf(mCONCEPTOS_TMP.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            SELARIOMINIMO_GENERAL_DF = UMA
            SELARIOMINIMO_COMEDOR_DF = SELARIOMINIMO_GENERAL_DF * 2 * 1.2

            If mCONCEPTOS_TMP.Item("59").Capturado Then
                If mCONCEPTOS_TMP.Item("59").Cap1 <> 0 Then
                    mCONCEPTOS_TMP.Item("59").Total = mCONCEPTOS_TMP.Item("59").Cap1
                Else
                    mCONCEPTOS_TMP.Item("59").Total = 0
                End If
            Else
                ' Dias is an Integer, so the summed DVIG, DVAC and DPEND days are rounded when
                ' stored.
                Dias = mCONCEPTOS_TMP.Item("DVIG").Total + mCONCEPTOS_TMP.Item("DVAC").Total + mCONCEPTOS_TMP.Item("DPEND").Total
                ' Twenty percent of the base per day. With a base of 100 and 15 days the total is
                ' 100 * 0.2 * 15 = 300.
                mCONCEPTOS_TMP.Item("59").Total = SELARIOMINIMO_GENERAL_DF * 0.2 * Dias
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function





#End Region

End Class
