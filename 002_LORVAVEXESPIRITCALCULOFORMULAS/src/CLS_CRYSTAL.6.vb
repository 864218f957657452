' Calculates payroll deductions, with every function reading and writing entries of a concept
' collection keyed by short codes such as "51J", "52" or "56". Most functions follow one pattern:
' a concept flagged as captured takes its manually entered Cap value, and otherwise its Total is
' derived from other concepts that must already be computed. Order therefore matters: 51F reads
' 51J, 53 reads perception 45, 53D reads 53, 54 reads 42, and 55 reads PERC, 51, 51A and 52. d_52
' also writes 52A, and d_52A only replaces that value when 52A is captured. Any exception is shown
' in a message box and swallowed, leaving the collection partly updated; results travel through
' the collection, not the return value.
Option Strict Off
Option Explicit On

Partial Public Class CLS_CRYSTAL
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
#Region "DEDUCCIONES"
    ''' <summary>
    ''' Derives IVA caused on fees as 16% of concept 01A, stored as a negative amount; e.g. 01A =
    ''' 10,000 gives 10,000 × 0.16 × -1 = -1,600.
    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                ' Exempt and taxable parts are zeroed in both branches, so a captured value never
                ' carries over exempt or taxable amounts.
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes two thirds of 51J with the sign flipped, so 51J must be computed first; since 51J is
    ''' stored negative, the result is positive, e.g. 51J = -1,600 gives (-1,600 / 3) × 2 × -1 =
    ''' 1,066.67.
    ''' </summary>
    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = (.Item("51J").Total / 3) * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the employee IMSS quota. It counts the days for each branch, takes the percentage
    ''' rates and wage caps from the newest dbPORCIMSS row, then adds five components into 52 and
    ''' copies the two capped ones into 52A.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mDiferenciaCestaV As Integer
            Dim mDiasMesQ As Integer
            Dim mCONCEPTOSxx As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSxx = mCONCEPTOS
            Dim mPERIODOXX As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORXX As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALESXX As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' The general parameter's minimum wage is the base unit for the exemption threshold,
            ' the three-times excess limit and the wage caps below.
            Dim mSalioTodoElMes As Double = gPARAMS02.SalarioMinimoDf
            Dim lSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADORXX, mPERIODOXX)
            ' Calendar length of the month holding the period start, e.g. a start in February 2024
            ' gives 29.
            mDiasMesQ = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim lDiasAusentismoAnterior As Integer

            lDiasAusentismoAnterior = mANUALESXX.Item("DAUS").AcumuladoMensual
            lDiasAusentismoAnterior = lDiasAusentismoAnterior - (mANUALESXX.Item("DINCAP").AcumuladoMensual + mANUALESXX.Item("DIASM").AcumuladoMensual + mANUALESXX.Item("DIAST").AcumuladoMensual)
            If mDiferenciaCestaV >= 7 Then
                lDiasAusentismoAnterior = lDiasAusentismoAnterior - 7
            Else
                lDiasAusentismoAnterior = 0
            End If

            Dim lDiasAusentismoActual As Integer
            ' Current absence days, minus incapacity days (DINCAP, DIASM, DIAST), since those are
            ' counted separately.
            lDiasAusentismoActual = mCONCEPTOSxx.Item("DAUS").Total
            lDiasAusentismoActual = lDiasAusentismoActual - (mCONCEPTOSxx.Item("DINCAP").Total + mCONCEPTOSxx.Item("DIASM").Total + mCONCEPTOSxx.Item("DIAST").Total)
            Dim lDiasAusentismoTotal As Integer
            lDiasAusentismoTotal = lDiasAusentismoAnterior + lDiasAusentismoActual
            ' IIf keeps the combined absence total from going negative when incapacity days exceed
            ' recorded absences.
            lDiasAusentismoTotal = IIf(lDiasAusentismoTotal < 0, 0, lDiasAusentismoTotal)
            Dim lDiasImssCotizados As Integer

            ' Periods whose category does not start with "M" count DVIG days, while monthly
            ' periods count the whole calendar month; this value is the base for every day count
            ' below.
            If Mid(mPERIODO.Categoria.Trim, 1, 1) <> "M" Then
                lDiasImssCotizados = mCONCEPTOSxx.Item("DVIG").Total
            Else
                lDiasImssCotizados = mDiasMesQ
            End If

            Dim lPagoMesConfianza As Integer = 0
            ' Adds one day for "C" type workers in the closing quincena of a 31-day month when the
            ' PagoConfianza parameter is on. Only this check compares the category without
            ' trimming it first.
            If mDiasMesQ = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lPagoMesConfianza = 1
            End If

            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("52")
            Dim lDiasPercepcionesN As Integer
            Dim lDiasPercepcionesG As Integer
            Dim lDiasPercepcionesP As Integer
            Dim lDiasPercepcionesI As Integer
            Dim lDiasPercepcionesF As Integer
            lDiasPercepcionesN = lDiasImssCotizados + lDiasAusentismoActual - (mCONCEPTOSxx.Item("DINCAP").Total + mCONCEPTOSxx.Item("DIASM").Total + mCONCEPTOSxx.Item("DIAST").Total) + lPagoMesConfianza
            lDiasPercepcionesP = lDiasImssCotizados + lDiasAusentismoActual - (mCONCEPTOSxx.Item("DINCAP").Total + mCONCEPTOSxx.Item("DIASM").Total + mCONCEPTOSxx.Item("DIAST").Total) + lPagoMesConfianza
            lDiasPercepcionesG = lDiasImssCotizados + lDiasAusentismoActual - (mCONCEPTOSxx.Item("DINCAP").Total + mCONCEPTOSxx.Item("DIASM").Total + mCONCEPTOSxx.Item("DIAST").Total) + lPagoMesConfianza
            lDiasPercepcionesI = lDiasImssCotizados - (mCONCEPTOSxx.Item("DINCAP").Total + mCONCEPTOSxx.Item("DIASM").Total + mCONCEPTOSxx.Item("DIAST").Total) + lPagoMesConfianza
            lDiasPercepcionesF = lDiasImssCotizados - (mCONCEPTOSxx.Item("DINCAP").Total + mCONCEPTOSxx.Item("DIASM").Total + mCONCEPTOSxx.Item("DIAST").Total) + lPagoMesConfianza

            ' A captured 52 uses the first nonzero of Cap1, Cap2 and Cap3, or 0. Only Cap1 is also
            ' added to DNOM days, and in this branch 52A is left as it was.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("DNOM").Total + mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Workers earning less than 1.0452 times the base wage get no quota, and the
                ' function exits before 52A is written. E.g. with a base of 248.93 the threshold
                ' is about 260.18.
                If mTRABAJADORXX.SueldoDiario < (mSalioTodoElMes * 1.0452) Then
                    mCONCEPTOSxx.Item("52").Total = 0
                    Exit Function
                End If

                Dim lFactorDias As Double
                lFactorDias = (((mCONCEPTOSxx.Item("DVAC").Total * mCONCEPTOSxx.Item("21").Total) + mCONCEPTOSxx.Item("30").Total) / 365)
                Dim lGratif_PrimaDominCompMes As Double
                lGratif_PrimaDominCompMes = ((mCONCEPTOSxx.Item("10").Total + mCONCEPTOSxx.Item("19").Total + mCONCEPTOSxx.Item("18").Total + mCONCEPTOSxx.Item("17").Total + mCONCEPTOSxx.Item("45").Total) / lDiasImssCotizados)

                Dim lSueldoIntegrado As Double
                lSueldoIntegrado = mTRABAJADORXX.SueldoIntegrado

                Dim lRowImss As DataRow()
                Dim lRowData As DataRow
                ' This takes the newest rate row dated on or before the period's start. If no row
                ' matches, every rate and cap stays 0.
                lRowImss = dbPORCIMSS.Select("FECHA<=#" & mPERIODOXX.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                Dim lCuotaPTSPD As Double = 0 'Prestaciones en dinero
                Dim lCuotaPTSPE As Double = 0 'Prestaciones en especie
                Dim lCuotaPENASSN As Double = 0
                Dim lCuotaPVTO As Double = 0

                Dim lCuotaPENIVM As Double = 0

                Dim lTopeCuotaPENIVF As Integer = 0
                Dim lTopeCuotaCEVIVF As Integer = 0

                ' Without a matching rate row every rate and cap stays 0, so the quota comes out
                ' 0. Rates are percentages and are divided by 100 below. The cap values are
                ' multiples of the base wage held as Integer, so fractional stored values are
                ' rounded when assigned under Option Strict Off.
                If lRowImss.Length > 0 Then
                    lRowData = lRowImss(0)
                    lCuotaPVTO = IIf(Not IsDBNull(lRowData.Item("cpt")), lRowData.Item("cpt"), 0)
                    lCuotaPTSPD = IIf(Not IsDBNull(lRowData.Item("pdt")), lRowData.Item("pdt"), 0)
                    lCuotaPTSPE = IIf(Not IsDBNull(lRowData.Item("crpt")), lRowData.Item("crpt"), 0)
                    lCuotaPENASSN = IIf(Not IsDBNull(lRowData.Item("ivt")), lRowData.Item("ivt"), 0)
                    lCuotaPENIVM = IIf(Not IsDBNull(lRowData.Item("cvt")), lRowData.Item("cvt"), 0)
                    lTopeCuotaPENIVF = IIf(Not IsDBNull(lRowData.Item("cvst")), lRowData.Item("cvst"), 0)
                    lTopeCuotaCEVIVF = IIf(Not IsDBNull(lRowData.Item("ivst")), lRowData.Item("ivst"), 0)
                End If

                'El ausentismo de primeros 7 días se consideran enfermedad general
                'y no accidente de trabajo, si lleva acomulado más de 10 días
                'no se dá categoria de enfermedad general, cualquier otra reincidencia
                'se considera en accidente o enfermedad de trabajo la acumulada, y 
                'la actual.
                Dim lDiasDescontar As Integer
                lDiasDescontar = mCONCEPTOSxx.Item("DNOM").Total
                Dim lDiasBase As Integer
                Dim lDiasDescAusentismo As Integer

                lDiasBase = mCONCEPTOSxx.Item("DINCAP").Total + mCONCEPTOSxx.Item("DIASM").Total + mCONCEPTOSxx.Item("DIAST").Total

                If mPERIODOXX.Categoria = "QUINCENAL" And lDiasBase >= 15 Then
                    lDiasDescontar = lDiasDescontar - lPagoMesConfianza
                End If

                lDiasDescAusentismo = mCONCEPTOSxx.Item("DAUS").Total - lDiasBase

                lDiasDescontar = IIf(lDiasDescontar <= 0, 0, lDiasDescontar)
                lDiasBase = IIf(lDiasBase <= 0, 0, lDiasBase)
                lDiasDescAusentismo = IIf(lDiasDescAusentismo <= 0, 0, lDiasDescAusentismo)

                If lDiasDescontar < (lDiasBase + lDiasDescAusentismo) Then
                    lDiasBase = 0
                End If

                Dim lCuotaPENASSNIM As Double
                Dim lCuotaPVTOIM As Double
                Dim lCuotaPTSPEIM As Double
                Dim lCuotaCEVIVMIM As Double

                Dim lCuotaPENASF As Double

                ' The surplus component applies only to the integrated wage above three base
                ' wages, and a negative result is clipped to 0. E.g. integrated 1,000, base
                ' 248.93, rate 0.40%, 15 days: (1,000 - 746.79) × 0.004 × 15 = 15.19.
                lCuotaPENASSNIM = (lSueldoIntegrado - (mSalioTodoElMes * 3)) * (lCuotaPVTO / 100) * lDiasPercepcionesN
                If lCuotaPENASSNIM < 0 Then lCuotaPENASSNIM = 0
                ' Cash and in-kind benefit components apply to the full integrated wage, using the
                ' P and G day counts.
                lCuotaPVTOIM = lSueldoIntegrado * (lCuotaPTSPD / 100) * lDiasPercepcionesP
                lCuotaPTSPEIM = lSueldoIntegrado * (lCuotaPTSPE / 100) * lDiasPercepcionesG

                ' The integrated wage is capped at cap × base, e.g. a cap of 25 with a base of
                ' 248.93 limits the daily wage to 6,223.25. The ivst cap goes with the ivt rate.
                If mTRABAJADORXX.SueldoIntegrado >= lTopeCuotaCEVIVF * mSalioTodoElMes Then
                    lCuotaCEVIVMIM = mSalioTodoElMes * lTopeCuotaCEVIVF * (lCuotaPENASSN / 100) * lDiasPercepcionesI
                Else
                    lCuotaCEVIVMIM = mTRABAJADORXX.SueldoIntegrado * (lCuotaPENASSN / 100) * lDiasPercepcionesI
                End If

                ' The same capping for the cvt rate, using the cvst multiple and the F day count,
                ' which excludes current absences.
                If mTRABAJADORXX.SueldoIntegrado >= lTopeCuotaPENIVF * mSalioTodoElMes Then
                    lCuotaPENASF = mSalioTodoElMes * lTopeCuotaPENIVF * (lCuotaPENIVM / 100) * lDiasPercepcionesF
                Else
                    lCuotaPENASF = mTRABAJADORXX.SueldoIntegrado * (lCuotaPENIVM / 100) * lDiasPercepcionesF
                End If
                If lCuotaPENASSNIM < 0 Then lCuotaPENASSNIM = 0

                ' 52 holds the sum of all five components, and 52A isolates the two capped ones so
                ' later steps can read that portion separately.
                mCONCEPTOSxx.Item("52").Total = lCuotaPENASSNIM + lCuotaPVTOIM + lCuotaPTSPEIM + lCuotaCEVIVMIM + lCuotaPENASF
                mCONCEPTOSxx.Item("52A").Total = lCuotaCEVIVMIM + lCuotaPENASF
            End If


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 52A normally keeps the value d_52 wrote; only a captured entry replaces it, and exempt and
    ''' taxable parts are always cleared.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then _
                    .Item("52A").Total = .Item("52A").Cap1

                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The IMSS refund has no computed value: it is set only from a capture, and otherwise keeps
    ''' whatever Total it had.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("52D").Capturado Then _
                    .Item("52D").Total = .Item("52D").Cap1

                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The food voucher deduction mirrors perception 45. A captured amount overwrites both 53 and
    ''' 45, so anything that read 45 before this call sees the old value.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry sets the extraordinary union fee, while exempt and taxable are cleared
    ''' either way.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("53A").Capturado Then _
                    .Item("53A").Total = .Item("53A").Cap1

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Set only from a capture; otherwise Total, Exento and Gravado are left untouched, unlike the
    ''' deductions that clear them.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule as 53B, with no clearing of exempt or taxable parts.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, this is computed only for company "002" in the closing period of the
    ''' month with factor SPA, SNA or SMB, as 0.1% of 53, e.g. 53 = 1,500 gives 1.50. In every other
    ''' case Total is untouched.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And _
                mPERIODO.IsMesFin And _
                (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The savings fund deduction and 54A both mirror perception 42. A capture whose Cap1 is 0
    ''' leaves both as they were, rather than zeroing them.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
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

                    ' Payroll type 6 clears both the deduction and 54A even though 42 may be
                    ' nonzero.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only, with no computed fallback and no clearing of exempt or taxable parts.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then _
                   .Item("54D").Total = .Item("54D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The employee's basic kardex is loaded before the pension calculation. That calculation
    ''' receives the PERC, 51, 51A and 52 totals, so those concepts must already be final; the
    ''' trailing arguments are passed as 0.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(
                                mTRABAJADOR.ClaveCompania,
                                mTRABAJADOR.Clave,
                                mPERIODO.TipoNomina,
                                mPERIODO.Clave,
                                .Item("PERC").Total,
                                .Item("51").Total,
                                .Item("51A").Total,
                                .Item("52").Total, 0, 0, 0, 0, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Infonavit credit deduction from the credit type: a percentage of the integrated
    ''' wage (types 1 and 4), a fixed monthly amount (type 2), or base wages spread over the
    ''' bimester (type 3). Each is prorated by the days counted.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lDiasMes As Double
            Dim lVsmDf As Double
            Dim lRowData As DataRow()
            Dim lImporte As Double
            Dim lPorcentajeImpulso As Double = 0
            Dim lQuery As String
            Dim mPERIODOXX As CLS_PERIODO
            mPERIODOXX = mPERIODO
            Dim mANUALESXX As CLS_COLLECTION_CONCEPTOS
            mANUALESXX = mANUALES
            Dim mTRABAJADORXX As CLS_TRABAJADORc
            mTRABAJADORXX = mTRABAJADOR
            Dim lDiasMesCotizados As Double

            lDiasMes = DateTime.DaysInMonth(mPERIODOXX.FechaInicial.Year, mPERIODOXX.FechaInicial.Month)

            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("56")
            ' A captured entry uses the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three
            ' are zero.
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
                ' Movement type 1 zeroes the deduction. Credit types outside 1 to 4 fall through
                ' without setting Total, so it keeps its prior value.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional credits start from the employee's Infonavit day count and
                        ' lose one day per matching absence row and per incapacity row between the
                        ' credit start and the period end; the count is clipped at 0. Single
                        ' quotes in the key are doubled so the filter expression stays valid.
                        If mTRABAJADOR.InfonavitProporcional Then
                            lDiasMesCotizados = mTRABAJADOR.DiasCalculoInfonavit
                            '-- Quitar días calculo de faltas e incapacidades.
                            lQuery = "(" & "cve146" & "=" & "'" & mTRABAJADORXX.Clave.Trim.Replace("'", "''") & "'" & ") and " &
                            "(" & "fha194" & ">=" & "'" & Format(mTRABAJADORXX.FechaIniciaCredito, "dd/MM/yyyy") & "'" & " and " & "fha194" & "<=" & "'" & Format(mPERIODOXX.FechaFinal, "dd/MM/yyyy") & "')" &
                            " and (tipo IN ('F','O','P','R','S'))"

                            lRowData = gdtFALTAS.Select(lQuery)
                            Dim lDiasFaltas As Integer
                            lDiasFaltas = lRowData.Length
                            lQuery = "(" & "CLAVE_TRABAJADOR" & "=" & "'" & mTRABAJADORXX.Clave.Trim.Replace("'", "''") & "'" & ") and " &
                            "(" & "FECHA" & ">=" & "'" & Format(mTRABAJADORXX.FechaIniciaCredito, "dd/MM/yyyy") & "'" & " and " & "FECHA" & "<=" & "'" & Format(mPERIODOXX.FechaFinal, "dd/MM/yyyy") & "')" &
                            " and (tipo in ('I','M','T'))"

                            lRowData = gdtINCAPACIDADES.Select(lQuery)
                            lDiasFaltas = lDiasFaltas + lRowData.Length

                            lDiasMesCotizados = lDiasMesCotizados - (lDiasFaltas)
                            If lDiasMesCotizados <= 0 Then lDiasMesCotizados = 0
                        Else
                            ' Non-proportional credits count paid days as the sum of DNOM, DVAC,
                            ' DIASC, DPEND and SEPD.
                            lDiasMesCotizados = mCONCEPTOS.Item("DNOM").Total + _
                            mCONCEPTOS.Item("DVAC").Total + _
                            mCONCEPTOS.Item("DIASC").Total + _
                            mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                        End If

                        lDiasMes = mTRABAJADOR.DiasTopeInfonavit

                        ' For types 1 and 4 granted on or before the cutoff, the percentage comes
                        ' from the discount table row whose range contains integrated wage ÷
                        ' minimum wage, using the 20%, 25% or 30% column that matches
                        ' ValorCredito. Any other value uses ValorCredito itself, and when no row
                        ' matches the percentage stays 0.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADORXX.FechaOtorgamiento <= "30/1/1998" Then
                                Dim lSalarioMinimo As Double
                                lSalarioMinimo = GetSalarioMinimo_(mTRABAJADORXX, mPERIODOXX)
                                Dim lDescInfo As DataRow()
                                Dim lAreaGeo As Double
                                lAreaGeo = mTRABAJADORXX.SueldoIntegrado / lSalarioMinimo
                                lDescInfo = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & lAreaGeo & " AND Rango_superior >= " & lAreaGeo)
                                If lDescInfo.Length > 0 Then
                                    If mTRABAJADORXX.ValorCredito = 20 Then
                                        lPorcentajeImpulso = lDescInfo(0).Item("20%")
                                    ElseIf mTRABAJADORXX.ValorCredito = 25 Then
                                        lPorcentajeImpulso = lDescInfo(0).Item("25%")
                                    ElseIf mTRABAJADORXX.ValorCredito = 30 Then
                                        lPorcentajeImpulso = lDescInfo(0).Item("30%")
                                    Else
                                        lPorcentajeImpulso = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                lPorcentajeImpulso = mTRABAJADOR.ValorCredito
                            End If

                            ' E.g. 20% with an integrated wage of 500 and 30 days gives 20 × 500 ×
                            ' 30 / 100 = 3,000.
                            mCONCEPTO.Total = (lPorcentajeImpulso * ((mTRABAJADOR.SueldoIntegrado) * (lDiasMesCotizados))) / 100
                            lImporte = mTRABAJADOR.SueldoIntegrado * lDiasMes * (lPorcentajeImpulso / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a fixed monthly amount over 30 days, e.g. 1,200 / 30
                            ' × 15 = 600.
                            mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / 30) * (lDiasMesCotizados)
                            lImporte = mTRABAJADOR.ValorCredito
                            lImporte = (lImporte / 30) * lDiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            lVsmDf = gPARAMS02.SalarioMinimoDf
                            ' Type 3 spreads ValorCredito base wages, times 2, over the bimester's
                            ' days. E.g. base 248.93, value 10, 61 days, 15 days counted: 248.93 ×
                            ' 10 × 2 / 61 × 15 ≈ 1,224.24.
                            mCONCEPTO.Total = (lVsmDf * mTRABAJADOR.ValorCredito * 2 / mPERIODOXX.Dias_Bim) * (lDiasMesCotizados)
                            lImporte = lVsmDf * mTRABAJADOR.ValorCredito
                            lImporte = (lImporte / 30) * lDiasMes
                        End If
                    End If

                Else
                    mCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Infonavit refund is set only from a capture; otherwise its Total keeps its earlier
    ''' value.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then _
                   .Item("56B").Total = .Item("56B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
