' Computes payroll deduction concepts by writing Total, Exento and Gravado on the concept
' collection each caller passes in; results go into that collection, not into the return value.
' Most methods first check Capturado and let a captured amount (Cap1, or Cap1 then Cap2 then Cap3)
' replace the computed one. Several methods read totals that others write, so call order matters:
' d_53_VALES_DESPENSA_ fills 53 before d_53D_VALES_DESPENSA_ reads it, and d_52_Imss fills 52 and
' 52A before d_52A_IMSS_CESENTIA_VEJEZ_ and d_55_PENSION_ALIMENTICIA_ use them. Each method
' catches any exception, shows its label and message in a MessageBox and returns, keeping whatever
' totals were already set.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.OleDb
Imports System.Data
Imports System.Math
Imports System.Windows.Forms


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out the IMSS worker quota for concept 52 and its 52A share from the integrated salary,
    ''' the rate row in force on the period start, and day counts built from DVIG and DPEND less
    ''' incapacity days (DINCAP, DIASM, DIAST). Workers whose daily wage is below the minimum times
    ''' 1.0452 get 52 = 0. The operacion argument matters only for the extra 31st-day rule.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim _DTS As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' Indemniza and SMGDia both pick the daily UMA when concept 52 has AplicaUma =
                ' "SI", otherwise the minimum wage; only Indemniza feeds the quotas below.
                Dim Indemniza As Double = IIf(_CONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SMGDia As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                '****************************************************************
                '************** CALCULO PARAM. VIPERIODO DEVENGADOS*****************
                '****************************************************************

                Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Absence days accumulated for the month, net of incapacity days, from the annual
                ' collection.
                Dim _Faltas As Integer = _DTS.Item("DAUS").AcumuladoMensual
                _Faltas -= _DTS.Item("DINCAP").AcumuladoMensual + _DTS.Item("DIASM").AcumuladoMensual + _DTS.Item("DIAST").AcumuladoMensual
                Dim DiasPeriodo As Integer
                If DiasPeriodo >= 7 Then
                    _Faltas -= 7
                Else
                    _Faltas = 0
                End If
                ' Absence days in the current period net of incapacity days; this is subtracted
                ' again for the two capped quota day counts below.
                Dim _perActual As Integer = _CONCEPTOS.Item("DAUS").Total
                _perActual -= _CONCEPTOS.Item("DINCAP").Total + _CONCEPTOS.Item("DIASM").Total + _CONCEPTOS.Item("DIAST").Total

                Dim _TFaltas As Integer = _Faltas + _perActual
                _TFaltas = IIf(_TFaltas < 0, 0, _TFaltas)

                ' Base IMSS days for the period; e.g. DVIG 15 and DPEND 0 give 15, or 16 once the
                ' 31st-day bonus below is added.
                Dim IMSSPERIODO As Integer = _CONCEPTOS("DVIG").Total + _CONCEPTOS("DPEND").Total
                Dim _UltimoMesVacData As Integer = 0
                ' Adds one day when the month has 31 days, the period category starts with Q or M,
                ' the period closes the month, the worker's CategoriaFactor is "C", PagoConfianza
                ' is on and operacion is "N".
                If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And _TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                    _UltimoMesVacData = 1
                End If
                Dim _Compara As CLS_CONCEPTO = mCONCEPTOS.Item("52")
                IMSSPERIODO += _UltimoMesVacData
                ' Dias52N, Dias52A and Dias52D come out the same: IMSS days less incapacity days.
                ' E.g. 16 − (1 + 0 + 0) = 15.
                Dim Dias52N As Integer = IMSSPERIODO - (_CONCEPTOS.Item("DINCAP").Total + _CONCEPTOS.Item("DIASM").Total + _CONCEPTOS.Item("DIAST").Total)
                Dim Dias52A As Integer = IMSSPERIODO - (_CONCEPTOS.Item("DINCAP").Total + _CONCEPTOS.Item("DIASM").Total + _CONCEPTOS.Item("DIAST").Total)
                Dim Dias52D As Integer = IMSSPERIODO - (_CONCEPTOS.Item("DINCAP").Total + _CONCEPTOS.Item("DIASM").Total + _CONCEPTOS.Item("DIAST").Total)
                ' Dias52InE and Dias52In also subtract the current period's net absences, e.g. 16
                ' − 2 − 1 = 13.
                Dim Dias52InE As Integer = IMSSPERIODO - _perActual - (_CONCEPTOS.Item("DINCAP").Total + _CONCEPTOS.Item("DIASM").Total + _CONCEPTOS.Item("DIAST").Total)
                Dim Dias52In As Integer = IMSSPERIODO - _perActual - (_CONCEPTOS.Item("DINCAP").Total + _CONCEPTOS.Item("DIASM").Total + _CONCEPTOS.Item("DIAST").Total)
                ' Each day count is floored at 0, so large incapacity totals can't turn a quota
                ' negative.
                Dias52N = IIf(Dias52N < 0, 0, Dias52N)
                Dias52A = IIf(Dias52A < 0, 0, Dias52A)
                Dias52D = IIf(Dias52D < 0, 0, Dias52D)
                Dias52InE = IIf(Dias52InE < 0, 0, Dias52InE)
                Dias52In = IIf(Dias52In < 0, 0, Dias52In)
                ' A captured 52 takes the first non-zero of Cap1, Cap2, Cap3, else 0. Only the
                ' Cap1 case also adds that amount to the DNOM total, and 52A is not touched on
                ' this path.
                If _Compara.Capturado Then
                    If _Compara.Cap1 <> 0 Then
                        _Compara.Total = _Compara.Cap1
                        mCONCEPTOS.Item("DNOM").Total += _Compara.Cap1
                    Else
                        If _Compara.Cap2 <> 0 Then
                            _Compara.Total = _Compara.Cap2
                        Else
                            If _Compara.Cap3 <> 0 Then
                                _Compara.Total = _Compara.Cap3
                            Else
                                _Compara.Total = 0
                            End If
                        End If
                    End If
                Else

                    'IMSS EXTRA, VACACIONES, PRIMA VACACIONAL
                    If _TRABAJADOR.SueldoDiario >= gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        Dim IMSS_VacData As Double = (_CONCEPTOS.Item("DVAC").Total * _CONCEPTOS.Item("21").Total + _CONCEPTOS.Item("30").Total) / 365
                        Dim ImssVacacNoGrabadas As Double = (_CONCEPTOS.Item("10").Total + _CONCEPTOS.Item("19").Total + _CONCEPTOS.Item("18").Total + _CONCEPTOS.Item("17").Total + _CONCEPTOS.Item("45").Total) / IMSSPERIODO

                        '**************RETENCIONES IMSS ACTUALES*******************
                        Dim SueldoIntegrado As Double = _TRABAJADOR.SueldoIntegrado
                        ' Rates are ordered newest first, so Rows(0) is the latest set dated on or
                        ' before the period's start date. If no row qualifies,
                        ' every rate stays 0 and each quota below computes to 0.
                        Dim Rows As DataRow() = dbPORCIMSS.Select("FECHA<=#" & _PERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                        ' Rate percentages read from the first (latest) rate row; they stay 0 when
                        ' no row qualifies.
                        Dim cpt As Double
                        Dim pdt As Double
                        Dim crpt As Double
                        Dim ivt As Double
                        Dim cvt As Double
                        ' cvst and ivst are salary multiples used as caps; being Integer, the row
                        ' values are converted implicitly under Option Strict Off.
                        Dim cvst As Integer
                        Dim ivst As Integer
                        ' A DBNull column yields 0 for that rate alone, so the matching quota term
                        ' becomes 0 while the others still compute.
                        If Rows.Length > 0 Then
                            With Rows(0)
                                cpt = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                pdt = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                crpt = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                ivt = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                cvt = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                cvst = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                ivst = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                            End With
                        End If
                        ' This term applies only to the salary above three times Indemniza. E.g.
                        ' salary 500, Indemniza 100, rate 20, 15 days: (500 − 300) × 0.20 × 15 =
                        ' 600; a salary under 300 gives a negative product, which is clamped to 0.
                        Dim _cpt As Double = ((SueldoIntegrado - Indemniza * 3) * (cpt / 100)) * Dias52N
                        If (_cpt < 0) Then _cpt = 0
                        ' These two terms apply their rates to the whole integrated salary over
                        ' the same day count, with no cap.
                        Dim _pdt As Double = SueldoIntegrado * (pdt / 100) * Dias52A
                        Dim _crpt As Double = SueldoIntegrado * (crpt / 100) * Dias52D
                        Dim _cvst As Double
                        Dim _ivst As Double
                        ' The salary base is capped at ivst × Indemniza. E.g. ivst 25 and
                        ' Indemniza 100 cap it at 2500, so a salary of 3000 is charged as 2500 ×
                        ' ivt% × Dias52InE.
                        If _TRABAJADOR.SueldoIntegrado >= (ivst * Indemniza) Then
                            _cvst = (Indemniza * ivst * (ivt / 100) * Dias52InE)
                        Else
                            _cvst = (_TRABAJADOR.SueldoIntegrado * (ivt / 100) * Dias52InE)
                        End If
                        ' Same capping, with cvst as the multiple and cvt as the rate over
                        ' Dias52In.
                        If _TRABAJADOR.SueldoIntegrado >= (cvst * Indemniza) Then
                            _ivst = (Indemniza * cvst * (cvt / 100) * Dias52In)
                        Else
                            _ivst = (_TRABAJADOR.SueldoIntegrado * (cvt / 100) * Dias52In)
                        End If

                        If _cpt < 0 Then _cpt = 0
                        ' 52 is the sum of all five terms; 52A keeps only the two capped terms, so
                        ' 52A is always part of 52.
                        _CONCEPTOS.Item("52").Total = _cpt + _pdt + _crpt + _cvst + _ivst
                        _CONCEPTOS.Item("52A").Total = _cvst + _ivst
                    Else
                        ' Below the wage threshold only 52 is reset; 52A keeps whatever value it
                        ' already had.
                        _CONCEPTOS.Item("52").Total = 0

                    End If

                End If
            End With

        Catch ex As Exception
            ' The error is shown and swallowed, so the caller continues with the concept values as
            ' they stand.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Applies a captured 52A amount over the one d_52_Imss derived, when run after it, and always
    ''' zeroes the exempt and taxable parts of 52A.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If _CONCEPTOS.Item("52A").Capturado Then
                    _CONCEPTOS.Item("52A").Total = _CONCEPTOS.Item("52A").Cap1
                End If
                ' Exento and Gravado are cleared on both paths, captured or not.
                _CONCEPTOS.Item("52A").Exento = 0
                _CONCEPTOS.Item("52A").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Uses the captured Cap1 for 52D when present and always zeroes its exempt and taxable parts;
    ''' with no capture the existing Total is kept.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If _CONCEPTOS.Item("52D").Capturado Then
                    _CONCEPTOS.Item("52D").Total = _CONCEPTOS.Item("52D").Cap1
                End If
                _CONCEPTOS.Item("52D").Exento = 0
                _CONCEPTOS.Item("52D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 in step: a captured 53 is written into both, otherwise 53 copies
    ''' the current 45 total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Writing Cap1 into 45 as well means later readers of 45 see the captured voucher
                ' amount.
                If _CONCEPTOS.Item("53").Capturado Then
                    _CONCEPTOS.Item("53").Total = _CONCEPTOS.Item("53").Cap1
                    _CONCEPTOS.Item("45").Total = _CONCEPTOS.Item("53").Cap1
                Else
                    ' With no capture, 53 depends on 45 having been computed already; an
                    ' uncomputed 45 gives its current value, likely 0.
                    _CONCEPTOS.Item("53").Total = _CONCEPTOS.Item("45").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Uses a captured 53A amount when present and always zeroes its exempt and taxable parts.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If _CONCEPTOS.Item("53A").Capturado Then
                    _CONCEPTOS.Item("53A").Total = _CONCEPTOS.Item("53A").Cap1
                End If
                _CONCEPTOS.Item("53A").Exento = 0
                _CONCEPTOS.Item("53A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Replaces 53B with Cap1 only when captured; otherwise the existing total stands.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If _CONCEPTOS.Item("53B").Capturado Then
                    _CONCEPTOS.Item("53B").Total = _CONCEPTOS.Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Replaces 53C with Cap1 only when captured; otherwise the existing total stands.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If _CONCEPTOS.Item("53C").Capturado Then
                    _CONCEPTOS.Item("53C").Total = _CONCEPTOS.Item("53C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets 53D from Cap1 when captured, or else to 0.1% of concept 53 for company "002" at month
    ''' end with TipoFactor SPA, SNA or SMB.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                If _CONCEPTOS.Item("53D").Capturado Then
                    _CONCEPTOS.Item("53D").Total = _CONCEPTOS.Item("53D").Cap1
                Else
                    ' Both strings are trimmed before comparing, so padded stored codes still
                    ' match; workers outside these cases keep their previous 53D total.
                    If (_TRABAJADOR.ClaveCompania.Trim() = "002" And _PERIODO.IsMesFin And (_TRABAJADOR.TipoFactor.Trim() = "SPA" Or _TRABAJADOR.TipoFactor.Trim() = "SNA" Or _TRABAJADOR.TipoFactor.Trim() = "SMB")) Then
                        ' E.g. a 53 total of 1500 gives 1.5; d_53_VALES_DESPENSA_ must run first
                        ' for 53 to be current.
                        _CONCEPTOS.Item("53D").Total = _CONCEPTOS.Item("53").Total * 0.001

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Sets savings fund concept 54 and its mirror 54A, both from either the captured amount or
    ''' concept 42.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                If _CONCEPTOS.Item("54").Capturado Then
                    ' A captured Cap1 of 0 leaves 54 and 54A at their previous values instead of
                    ' zeroing them.
                    If _CONCEPTOS.Item("54").Cap1 <> 0 Then
                        _CONCEPTOS.Item("54").Total = _CONCEPTOS.Item("54").Cap1
                        _CONCEPTOS.Item("54A").Total = _CONCEPTOS.Item("54").Cap1
                    End If

                Else
                    ' With no capture both concepts copy the 42 total.
                    _CONCEPTOS.Item("54").Total = _CONCEPTOS.Item("42").Total
                    _CONCEPTOS.Item("54A").Total = _CONCEPTOS.Item("42").Total

                    ' Payroll type 6 overrides the copy and zeroes both concepts.
                    If _PERIODO.TipoNomina = 6 Then
                        _CONCEPTOS.Item("54").Total = 0
                        _CONCEPTOS.Item("54A").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Replaces 54D with Cap1 only when captured; otherwise the existing total stands.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If _CONCEPTOS.Item("54D").Capturado Then
                    _CONCEPTOS.Item("54D").Total = _CONCEPTOS.Item("54D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Sets alimony concept 55 from Cap1 when captured, or otherwise from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, fed with the perceptions total, the 51 family of
    ''' deductions, the 52 IMSS total and the NOGR total.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If _CONCEPTOS.Item("55").Capturado Then
                    _CONCEPTOS.Item("55").Total = _CONCEPTOS.Item("55").Cap1
                Else

                    ' Deductions 51, 51B and 51C go in as a single sum; 51A is passed separately.
                    Dim DctPFA As Double = _CONCEPTOS.Item("51").Total + _CONCEPTOS.Item("51B").Total + _CONCEPTOS.Item("51C").Total
                    ' Loads the worker's basic kardex before the pension calculation is called.
                    _TRABAJADOR.LoadKardexBasico()
                    ' The 52 total is read here, so d_52_Imss must have run for the IMSS quota to
                    ' count; the six literal zeros fill the amount arguments this formula leaves
                    ' out.
                    _CONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(_TRABAJADOR.ClaveCompania,
                                                                                         _TRABAJADOR.Clave,
                                                                                         CStr(_PERIODO.TipoNomina),
                                                                                         _PERIODO.Clave,
                                                                                         _CONCEPTOS.Item("PERC").Total,
                                                                                         DctPFA,
                                                                                         _CONCEPTOS.Item("51A").Total,
                                                                                         _CONCEPTOS.Item("52").Total,
                                                                                         0,
                                                                                         0,
                                                                                         0,
                                                                                         0,
                                                                                         0,
                                                                                         0,
                                                                                         _CONCEPTOS.Item("NOGR").Total
                                                                                         )
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes INFONAVIT credit concept 56 from the worker's credit type (1 to 4), credit value
    ''' and a day count. It uses a captured amount first and gives 0 when Tipo_mov_infonavit is 1.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' FijoPerc is the percentage applied for credit types 1 and 4; it stays 0 when the
        ' discount table has no matching row.
        Dim FijoPerc As Double = 0
        Try
            With mCONCEPTOS
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                Dim _DTS As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim Dias56 As Double
                Dim _SM As Object
                Dim Resumen As Double
                Dim SMdeUMA As Double
                Dim FactUMA As Double
                Dim mRow As DataRow()
                Dim Ult_MesDeVacDatas As Integer = 0
                ' Workers with CategoriaFactor "C" use a 30-day month; others use the real length
                ' of the period's starting month.
                Dim DiasMes As Double = IIf(_TRABAJADOR.CategoriaFactor.Trim() = "C", 30, System.DateTime.DaysInMonth(_PERIODO.FechaInicial.Year, _PERIODO.FechaInicial.Month))

                ' Same extra-day rule as in d_52_Imss, without the operacion check.
                If System.DateTime.DaysInMonth(_PERIODO.FechaInicial.Year, _PERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And _TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    Ult_MesDeVacDatas = 1
                End If
                Dim _Compara As CLS_CONCEPTO = mCONCEPTOS.Item("56")
                ' A captured 56 takes the first non-zero of Cap1, Cap2, Cap3, else 0.
                If _Compara.Capturado Then
                    If _Compara.Cap1 <> 0 Then
                        _Compara.Total = _Compara.Cap1
                    Else
                        If _Compara.Cap2 <> 0 Then
                            _Compara.Total = _Compara.Cap2
                        Else
                            If _Compara.Cap3 <> 0 Then
                                _Compara.Total = _Compara.Cap3
                            Else
                                _Compara.Total = 0
                            End If
                        End If
                    End If
                Else

                    ' Checamos el tipo de movimiento en el acumulado
                    If Not _TRABAJADOR.Tipo_mov_infonavit = 1 Then
                        ' Credit types outside 1 to 4 leave the 56 total unchanged.
                        If _TRABAJADOR.TipoCredito = 1 Or _TRABAJADOR.TipoCredito = 2 Or _TRABAJADOR.TipoCredito = 3 Or _TRABAJADOR.TipoCredito = 4 Then

                            ' Proportional credits start from DiasCalculoInfonavit and subtract
                            ' one day per matching absence row and per incapacity row dated
                            ' between the credit start and the period end.
                            If _TRABAJADOR.InfonavitProporcional Then
                                Dias56 = _TRABAJADOR.DiasCalculoInfonavit
                                ' Single quotes in the worker key are doubled so the DataTable
                                ' filter expression stays valid.
                                Dim sWhereClause As String = "(cve146='" & _TRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(_TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(_PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                Dim ArrayDiasFaltas() As DataRow
                                ArrayDiasFaltas = gdtFALTAS.Select(sWhereClause)
                                Dim RegistrosEncontrados_1 As Integer = ArrayDiasFaltas.Length

                                sWhereClause = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(_TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(_PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                ArrayDiasFaltas = gdtINCAPACIDADES.Select(sWhereClause)
                                RegistrosEncontrados_1 += ArrayDiasFaltas.Length

                                ' E.g. 30 days with 2 absence rows and 1 incapacity row leave 27;
                                ' any result of 0 or less becomes 0.
                                Dias56 -= RegistrosEncontrados_1 'Se resta el nùmero total de faltas al dìas correspondientes
                                If (Dias56 <= 0) Then
                                    Dias56 = 0
                                End If
                            Else
                                ' Non-proportional credits count payroll, vacation, DIASC, pending
                                ' and SEPD days, plus the extra 31st day when it applies.
                                Dias56 = mCONCEPTOS.Item("DNOM").Total +
                                         mCONCEPTOS.Item("DVAC").Total +
                                         mCONCEPTOS.Item("DIASC").Total +
                                         mCONCEPTOS.Item("DPEND").Total +
                                         mCONCEPTOS.Item("SEPD").Total

                                Dias56 += Ult_MesDeVacDatas
                            End If

                            ' Types 1 and 4 charge a percentage of the integrated salary over
                            ' Dias56.
                            If (_TRABAJADOR.TipoCredito = 1 Or _TRABAJADOR.TipoCredito = 4) Then
                                ' Credits granted on or before the cutoff date in the code take
                                ' their percentage from the discount table; later ones use
                                ' ValorCredito directly as the percentage.
                                If Not System.DateTime.Compare(_TRABAJADOR.FechaOtorgamiento, New Date(1998, 1, 30)) > 0 Then
                                    SMdeUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' The salary is expressed as a multiple of the daily UMA or
                                    ' minimum wage, e.g. 400 / 100 = 4.
                                    FactUMA = _TRABAJADOR.SueldoIntegrado / SMdeUMA
                                    ' Selects the band where Rango_inferior < factor <=
                                    ' Rango_superior. Only the first matching row is used.
                                    mRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & FactUMA & " AND Rango_superior >= " & FactUMA)

                                    ' ValorCredito of 20, 25 or 30 selects that column of the
                                    ' band; any other value is used as the percentage itself.
                                    If mRow.Length > 0 Then
                                        If (_TRABAJADOR.ValorCredito = 20) Then
                                            FijoPerc = mRow(0).Item("20%")
                                        ElseIf (_TRABAJADOR.ValorCredito = 25) Then
                                            FijoPerc = mRow(0).Item("25%")
                                        ElseIf (_TRABAJADOR.ValorCredito = 30) Then
                                            FijoPerc = mRow(0).Item("30%")
                                        Else
                                            FijoPerc = _TRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    FijoPerc = _TRABAJADOR.ValorCredito
                                End If
                                ' E.g. FijoPerc 20, salary 400, 15 days: 20 × (400 × 15) / 100 =
                                ' 1200.
                                _Compara.Total = (FijoPerc * (_TRABAJADOR.SueldoIntegrado * Dias56) / 100)
                                Resumen = (_TRABAJADOR.SueldoIntegrado * DiasMes * (FijoPerc / 100))
                            ElseIf _TRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 treats ValorCredito as a monthly amount prorated by day,
                                ' e.g. 3000 / 30 × 15 = 1500.
                                _Compara.Total = ((_TRABAJADOR.ValorCredito / DiasMes) * Dias56)
                                Resumen = _TRABAJADOR.ValorCredito
                                Resumen = Resumen / 30 * DiasMes
                            ElseIf _TRABAJADOR.TipoCredito = 3 Then
                                If (gPARAMS02.FactorSubcidio > 0) Then
                                    _SM = gPARAMS02.FactorSubcidio
                                    ' Type 3 doubles the monthly credit value and spreads it over
                                    ' the days in the bimester, then multiplies by Dias56.
                                    _Compara.Total = (_SM * _TRABAJADOR.ValorCredito * 2 / _PERIODO.Dias_Bim) * Dias56
                                    Resumen = (_SM * _TRABAJADOR.ValorCredito)
                                    Resumen = Resumen / 30 * DiasMes
                                Else 'EN LITROS DE LECHE
                                    ' Without a positive FactorSubcidio the daily UMA or minimum
                                    ' wage is used instead, e.g. 100 × 30 × 2 / 61 × 15 ≈ 1475.41.
                                    SMdeUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    _Compara.Total = ((SMdeUMA * _TRABAJADOR.ValorCredito * 2) / _PERIODO.Dias_Bim) * Dias56
                                    Resumen = (SMdeUMA * _TRABAJADOR.ValorCredito)
                                    Resumen = Resumen / 30 * DiasMes
                                End If

                            End If
                        End If
                    Else
                        ' Tipo_mov_infonavit equal to 1 sets 56 to 0.
                        _Compara.Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Replaces 56B with Cap1 only when captured; otherwise the existing total stands.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim _PERIODO As CLS_PERIODO = mPERIODO
                Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If _CONCEPTOS.Item("56B").Capturado Then
                    _CONCEPTOS.Item("56B").Total = _CONCEPTOS.Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)

        End Try
    End Function

End Class
End Namespace
