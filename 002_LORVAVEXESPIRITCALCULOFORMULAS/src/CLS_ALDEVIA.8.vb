' Payroll and billing formulas for one worker and period. Each formula reads and writes the Total
' of concepts, keyed by code, in the CLS_COLLECTION_CONCEPTOS it is passed. The methods keep no
' state of their own and share results only through that collection and the global gPARAMS02, so
' call order matters: PERC and DEDU are read by the net-pay methods, GADM by SUBT, SUBT and IVA by
' TFAC, and DVAC and DAUS by PROPV and SAR. Each formula catches any exception and shows it in a
' message box with its own name. Writes made before the failure stay, and the caller carries on.
' Option Strict Off allows the implicit DataRow-to-number conversions and the numeric And test
' used below.
Option Strict Off
Option Explicit On

Imports ESPIRIT.MODELO
Imports ESPIRIT.PROCESOS
Imports ESPIRIT.BASEDEDATOS
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Espirit.Enumerados
Imports ESPIRIT.CONTABILIDAD

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

#Region ""

    ''' <summary>
    ''' Sets PROPV to the vacation-premium provision for the period. Seniority in whole years
    ''' selects a row of the integration table. That row gives the vacation days and premium
    ''' percentage, which are applied to the worker's daily salary and the period's day concepts.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lantiguedad As Integer
            ' DateDiff by Year counts calendar-year boundaries crossed, so one is taken off when the
            ' anniversary is not yet reached. The +1 makes the first year 1. Hired on the last day
            ' of one year with the period ending the next day gives 1.
            lantiguedad = DateDiff(Microsoft.VisualBasic.DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(Microsoft.VisualBasic.DateInterval.Year, lantiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then lantiguedad -= 1

            'Vemos la formula de la tabla
            Dim lfilas() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lantiguedad & "'")
            Dim ldias_vacaciones As Integer
            Dim lporcentaje_prima As Double
            Dim lprovision As Double = Nothing

            ' When no row matches, lprovision keeps its initial zero, so PROPV is still
            ' overwritten with 0 below.
            If lfilas.Length > 0 Then
                ldias_vacaciones = lfilas(0)("dias_vacaciones")
                lporcentaje_prima = lfilas(0)("porcentaje_prima")

                ' The / operator divides in floating point, so 12 / 365 is not truncated. Example:
                ' 12 vacation days, DVIG+DVAC+DPEND = 15, daily salary 400, premium 25 gives
                ' 12/365 × 15 × 400 × 0.25 ≈ 49.32.
                lprovision = (ldias_vacaciones / 365) * (mCOL_CONCEPTOS("DVIG").Total + mCOL_CONCEPTOS("DVAC").Total + mCOL_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (lporcentaje_prima / 100)
            End If


            mCOL_CONCEPTOS("PROPV").Total = lprovision

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DAUS is read as it stands, so it must already hold the period's absence days, which
            ' c_NO_CALCULADO_INCAPACITADO copies from the worker.
            Dim dausentismos As Integer = mCOL_CONCEPTOS("DAUS").Total
            ' Two percent of the integrated salary over the days actually worked. Example:
            ' integrated salary 500, 15 period days, 3 absences gives 500 × 12 × 0.02 = 120. More
            ' absences than days makes it negative.
            Dim lsar As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dausentismos) * 0.02

            mCOL_CONCEPTOS("SAR").Total = lsar

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' PERC is reset first so repeated runs do not accumulate. Then every concept of type
            ' "P" marked Totaliza is added.
            mCONCEPTOS("PERC").Total = 0.0#
            For Each lconcepto As CLS_CONCEPTO In mCONCEPTOS
                ' VB And evaluates both sides, so TipoConcepto is read even when Totaliza is
                ' False.
                If lconcepto.TipoConcepto.Trim() = "P" And lconcepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += lconcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Same pattern as PERC, but sums concepts of type "D" into DEDU.
            mCONCEPTOS("DEDU").Total = 0.0#
            For Each lconcepto As CLS_CONCEPTO In mCONCEPTOS
                If lconcepto.TipoConcepto.Trim() = "D" And lconcepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += lconcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Net pay goes to CHEQ only for card or cheque payment; UCase makes the type
            ' comparison case-insensitive. For any other payment type CHEQ is left as it was.
            ' Example: PERC 10000, DEDU 1800 gives CHEQ 8200.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then

                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then

                With mCONCEPTOS
                    ' Unlike CHEQ, this subtracts only concepts 51, 59, 65 and REDO from PERC, not
                    ' the full DEDU total.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The cash counterpart of CHEQ. Net pay is written to TOTA only when payment type is
            ' EFECTIVO, otherwise TOTA is untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then

                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With

            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mper As CLS_PERIODO = mPERIODO
                Dim lneto As Double

                ' Net is worked out once and then routed to exactly one of TARJ, CHEQ or TOTA.
                lneto = .Item("PERC").Total - .Item("DEDU").Total

                ' All three are zeroed first, so a payment type other than the three handled
                ' leaves every one of them at 0, and a worker who changed type keeps no stale
                ' amount.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = lneto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = lneto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = lneto
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_GADM_GASTOS_ADMINISTRATIVOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR

                ' A captured amount in Cap1 takes precedence over any computed value.
                If mCONCEPTOS("GADM").Capturado Then
                    mCONCEPTOS("GADM").Total = mCONCEPTOS("GADM").Cap1
                ElseIf RTrim(.ClaveSucursal) <> "9999" Then
                    ' Si no es el P10
                    If gPARAMS02.SocioActivo.Trim = "SI" Then
                        ' Administrative expense is a percentage of concept 01. Example: 01 =
                        ' 20000 and SocioPorcentaje = 10 gives GADM 2000. Branch key "9999" gets 0
                        ' instead; RTrim only removes trailing spaces, so leading spaces would not
                        ' match.
                        mCONCEPTOS("GADM").Total = mCONCEPTOS("01").Total * (gPARAMS02.SocioPorcentaje / 100)
                    Else
                        mCONCEPTOS("GADM").Total = mCONCEPTOS("01").Total * (gPARAMS02.SocioPorcentaje / 100)
                    End If
                Else
                    ' Si es  P10
                    mCONCEPTOS("GADM").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_GADM_GASTOS_ADMINISTRATIVOS_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SEGU_SEGURO_ASOCIADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                ' Without a capture SEGU is forced to 0. With one, Cap1 (1 or 2) and Cap2 (1 to 6)
                ' pick a fixed amount from this table.
                If mCONCEPTOS("SEGU").Capturado Then
                    ' Example: Cap1 = 2 and Cap2 = 4 gives 440. A pair outside the table leaves
                    ' SEGU's Total unchanged rather than zero.
                    If mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 1 Then
                        mCONCEPTOS("SEGU").Total = 70
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 2 Then
                        mCONCEPTOS("SEGU").Total = 130
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 3 Then
                        mCONCEPTOS("SEGU").Total = 190
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 4 Then
                        mCONCEPTOS("SEGU").Total = 250
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 5 Then
                        mCONCEPTOS("SEGU").Total = 310
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 6 Then
                        mCONCEPTOS("SEGU").Total = 370
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 1 Then
                        mCONCEPTOS("SEGU").Total = 150
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 2 Then
                        mCONCEPTOS("SEGU").Total = 250
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 3 Then
                        mCONCEPTOS("SEGU").Total = 350
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 4 Then
                        mCONCEPTOS("SEGU").Total = 440
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 5 Then
                        mCONCEPTOS("SEGU").Total = 525
                    ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 6 Then
                        mCONCEPTOS("SEGU").Total = 600
                    End If

                Else
                    mCONCEPTOS("SEGU").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_SEGU_SEGURO_ASOCIADO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SUBT_SUBTOTAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                ' Reads GADM, so c_GADM_GASTOS_ADMINISTRATIVOS_ has to run first for the subtotal
                ' to include it.
                mCONCEPTOS("SUBT").Total = mCONCEPTOS("01").Total + mCONCEPTOS("GADM").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_SUBT_SUBTOTAL_ : " & ex.Message)
        End Try
    End Function

    Public Function c_IVA_IVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                ' IVA is always set to 0 here, so TFAC ends up equal to SUBT.
                mCONCEPTOS("IVA").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_IVA_IVA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TFAC_TOTALFACTURACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                ' Total to bill is SUBT plus IVA, both read as they stand at call time.
                mCONCEPTOS("TFAC").Total = mCONCEPTOS("SUBT").Total + mCONCEPTOS("IVA").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TFAC_TOTALFACTURACION_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lExentos As Double = 0
            ' Every concept's Exento is summed with no filter on type, and the result overwrites
            ' EXEN.
            For Each lconcepto As CLS_CONCEPTO In mCONCEPTOS
                lExentos += lconcepto.Exento
            Next
            mCONCEPTOS("EXEN").Total = lExentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lPGR1 As Double = 0
            Dim lPGR2 As Double = 0
            Dim lPGR3 As Double = 0
            For Each lconcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Gravado amounts are split by Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to
                ' PGR3. Other codes are ignored, and all three targets are overwritten, not added
                ' to.
                Select Case lconcepto.Reglamento
                    Case 80 : lPGR1 += lconcepto.Gravado
                    Case 86 : lPGR2 += lconcepto.Gravado
                    Case 79 : lPGR3 += lconcepto.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = lPGR1
            mCONCEPTOS("PGR2").Total = lPGR2
            mCONCEPTOS("PGR3").Total = lPGR3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lcadena As String
            For Each lconcepto As CLS_CONCEPTO In mCONCEPTOS
                lcadena = lconcepto.Clave.Trim & ","
                ' InStr returns a position, and True converts to -1, so "position And True" stays
                ' non-zero and this works as a logical test. The list is wrapped in commas, so
                ' only a whole entry of Conceptos2pSn matches.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & lcadena) And (lconcepto.TipoConcepto.Trim = "P") Then
                    ' Adds onto whatever 2%SN already holds instead of resetting it first.
                    ' Example: a listed perception of 5000 with a rate of 0.02 adds 100.
                    mCONCEPTOS("2%SN").Total += lconcepto.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Copies the worker's incapacity, vacation and absence days into the day concepts
            ' later read by PROPV and SAR.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card or cheque zeroes CHEQ, and any other payment type zeroes TOTA. The net amount
            ' for the other channel is not touched.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    'c_01A_DIVISAS_EXTRANJERAS_
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim lDiasMes As Integer = Date.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(.FechaInicial))
                    Dim lMONTO_SUELDO_NOMINA_EXTRAN As Double = mCOL_CONCEPTOS("50").Total
                    Dim lMONTO_SUELDO_MENSUAL_EXTRAN As Double
                    'obtener el monto del concepto de sueldo del trabajador generado en espirit para sacarle la quincena
                    If mCOL_CONCEPTOS("01A").Cap1 <> 0.0# Or mCOL_CONCEPTOS("01A").Cap2 <> 0.0# Or mCOL_CONCEPTOS("01A").Cap3 <> 0.0# Then
                        ' Cap1 is a foreign-currency amount converted with TipoCambio. Half of the
                        ' result is kept as the fortnight share. Example: Cap1 1000 at a rate of
                        ' 20 gives 01A 20000 and a half of 10000.
                        If mCOL_CONCEPTOS("01A").Cap1 <> 0 Then
                            'obtener el sueldo mensual en moneda extranjera
                            mCOL_CONCEPTOS("01A").Total = mCOL_CONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                            lMONTO_SUELDO_MENSUAL_EXTRAN = (mCOL_CONCEPTOS("01A").Total / 2)
                        Else
                            ' Cap3 is taken as already in local currency, with no conversion.
                            If mCOL_CONCEPTOS("01A").Cap3 <> 0 Then
                                mCOL_CONCEPTOS("01A").Total = mCOL_CONCEPTOS("01A").Cap3
                                lMONTO_SUELDO_MENSUAL_EXTRAN = (mCOL_CONCEPTOS("01A").Total / 2)
                            End If
                        End If

                        ' The first non-zero capture of 61 wins. Otherwise 61 is derived as the
                        ' half-salary minus 65A, for example 10000 − 500 = 9500, and then stored
                        ' as a capture with an incidence recorded.
                        If mCOL_CONCEPTOS("61").Cap1 <> 0.0# Then
                            mCOL_CONCEPTOS("61").Total = mCOL_CONCEPTOS("61").Cap1
                        ElseIf mCOL_CONCEPTOS("61").Cap2 <> 0.0# Then
                            mCOL_CONCEPTOS("61").Total = mCOL_CONCEPTOS("61").Cap2
                        ElseIf mCOL_CONCEPTOS("61").Cap3 <> 0.0# Then
                            mCOL_CONCEPTOS("61").Total = mCOL_CONCEPTOS("61").Cap3
                        Else
                            ' Storing the derived value in Cap1 and marking it captured means a
                            ' later run finds Cap1 non-zero and reuses this amount instead of
                            ' deriving it again.
                            mCOL_CONCEPTOS("61").Total = lMONTO_SUELDO_MENSUAL_EXTRAN - mCOL_CONCEPTOS("65A").Total
                            mCOL_CONCEPTOS("61").Cap1 = mCOL_CONCEPTOS("61").Total
                            mCOL_CONCEPTOS("61").Capturado = True
                            mCOL_CONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' A Cap1 value for 50 is also marked captured and recorded as an
                        ' incidence. Cap2 or Cap3 values only set the Total.
                        If mCOL_CONCEPTOS("50").Cap1 <> 0.0# Then
                            mCOL_CONCEPTOS("50").Total = mCOL_CONCEPTOS("50").Cap1
                            mCOL_CONCEPTOS("50").Capturado = True
                            mCOL_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf mCOL_CONCEPTOS("50").Cap2 <> 0.0# Then
                            mCOL_CONCEPTOS("50").Total = mCOL_CONCEPTOS("50").Cap2
                        ElseIf mCOL_CONCEPTOS("50").Cap3 <> 0.0# Then
                            mCOL_CONCEPTOS("50").Total = mCOL_CONCEPTOS("50").Cap3
                        Else
                            ' Otherwise 50 is 61 minus CHEQ as CHEQ stands at this point, for
                            ' example 9500 − 8000 = 1500. It is then stored as a capture the same
                            ' way as 61.
                            mCOL_CONCEPTOS("50").Cap1 = mCOL_CONCEPTOS("61").Total - mCOL_CONCEPTOS("CHEQ").Total
                            mCOL_CONCEPTOS("50").Total = mCOL_CONCEPTOS("50").Cap1
                            mCOL_CONCEPTOS("50").Capturado = True
                            mCOL_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            For Each lconcepto As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, lconcepto.Clave.Trim) <> 0 Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds one concept's taxable part, Total minus Exento, to the PGR bucket chosen by its
    ''' Reglamento. This is an incremental, per-concept counterpart of c_PGR1_PERCEPCION_GRAVADA_.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento
                ' Example: Total 1000, Exento 300, Reglamento 86 adds 700 to PGR2. Other
                ' reglamento codes add nothing.
                Case 80 : mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 : mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 : mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
