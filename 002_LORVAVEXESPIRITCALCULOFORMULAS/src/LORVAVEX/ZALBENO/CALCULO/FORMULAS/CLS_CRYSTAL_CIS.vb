' Computes payroll concept amounts for one worker in one period, and stores each result in the
' Total of a concept in the shared collection, which is keyed by concept code. Two provisions take
' 5 and 2 percent of the integrated wage times the period days worked. Three others prorate the
' daily wage by days taken from dbTIPOSINTEGRACION for the worker's type and seniority row. Other
' methods total perceptions and deductions, split the net pay by payment type, and build exempt,
' taxed and base figures. Several methods read totals that others write, such as PERC, DEDU and
' EXEN, so the caller must run the producers first. Each method catches its own exceptions and
' shows them in a message box, and totals written before the failure stay set.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_CIS : Implements I_FORMULARIO
#Region " METODO PINFP  PROVISION_INFONAVIT_ " 'OK
    ''' <summary>
    ''' Writes PINFP as the integrated wage times the days worked times 5 percent. Days worked are
    ''' the period's Dias, plus one possible extra day, minus the DAUS total. For example, a wage of
    ''' 300 with 15 days, an extra day and 2 DAUS days gives 300 * 14 * 0.05 = 210.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR : End With
            With mCONCEPTOS : End With
            With mPERIODO
                ' The extra day applies only when the month containing FechaInicial has 31 days.
                ' The If below also requires a period category starting with "Q", a month-end
                ' period, a worker type starting with "C" and the PagoConfianza setting to be on.
                Dim wDiaDeMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim wDiaExtra As Integer = 0
                ' VB's And does not short-circuit, so every operand is evaluated even when an
                ' earlier one is already False.
                If wDiaDeMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    wDiaExtra = 1
                End If
                ' CInt rounds the DAUS total to the nearest integer (banker's rounding on .5), so
                ' a fractional day total does not carry its fraction into the day count.
                Dim wDiasDAUS As Integer = CInt(mCONCEPTOS("DAUS").Total)
                mCONCEPTOS("PINFP").Total = mTRABAJADOR.SueldoIntegrado() * (.Dias + wDiaExtra - wDiasDAUS) * (5 / 100)
            End With
        Catch ex As Exception
            ' The exception is only shown to the user. PINFP keeps whatever value it had before,
            ' and the method returns normally.
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region  '   OK
#Region " METODO PROAG PROVISION_AGUINALDO_ " 'OK
    ''' <summary>
    ''' Unlike AGUI below, this method adds no extra day. It prorates the table's aguinaldo days
    ''' over 365 against the DNOM plus DPEND days, times the daily wage.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim wANTIGUEDAD As Integer
            Dim wDAGUI As Integer
            Dim wAGUI As Double
            Dim wDias() As DataRow

            wCONCEPTOS = mCONCEPTOS
            ' Seniority counts completed years, and +1 makes it start at 1; hired in December
            ' with the period ending the next January gives 0 + 1 = 1.
            wANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The filter is built by string concatenation and compares seniority as a quoted text
            ' value. When several rows match, only the first is used.
            wDias = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & wANTIGUEDAD & "'")
            If wDias.Length > 0 Then
                wDAGUI = wDias(0)("dias_aguinaldo")
                wAGUI = wDAGUI / 365 * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            ' This line runs even when no table row matched, in which case wAGUI stays 0 and PROAG
            ' is reset to 0.
            mCONCEPTOS("PROAG").Total = wAGUI
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO AGUI PROVISION_AGUINALDO_ " 'OK
    ''' <summary>
    ''' Works like the PROAG method but adds the same conditional extra day to the DNOM plus DPEND
    ''' days. For example, 15 aguinaldo days, 15 + 0 + 1 days and a daily wage of 200 give 15 / 365
    ''' * 16 * 200 ≈ 131.51.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim wANTIGUEDAD As Integer
            Dim wDAGUI As Integer
            Dim wDiaDeMes As Integer
            Dim wDiaExtra As Integer

            Dim wAGUI As Double

            Dim wDias() As DataRow

            wCONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    wDiaDeMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                End With
                wDiaExtra = 0
                If wDiaDeMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    wDiaExtra = 1
                End If

                wANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                wDias = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & wANTIGUEDAD & "'")
                If wDias.Length > 0 Then
                    wDAGUI = wDias(0)("dias_aguinaldo")
                    ' The nested With blocks add nothing here, because every member is fully
                    ' qualified. With no matching row, AGUI is written as 0.
                    wAGUI = wDAGUI / 365 * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + wDiaExtra) * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS("AGUI").Total = wAGUI
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO PVAC PROVISION_VACACIONES_ " 'OK
    ''' <summary>
    ''' Applies the same proration as AGUI, but uses dias_vacaciones from the seniority row. For
    ''' example, 12 days over 15 worked days at 200 gives 12 / 365 * 15 * 200 ≈ 98.63.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim wANTIGUEDAD As Integer
            Dim wDVACA As Integer
            Dim wDiaDeMes As Integer
            Dim wDiaExtra As Integer
            Dim wPVACA As Double
            Dim wDias() As DataRow

            wCONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    wDiaDeMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                End With
                wDiaExtra = 0
                If wDiaDeMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    wDiaExtra = 1
                End If

                wANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                wDias = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & wANTIGUEDAD & "'")
                If wDias.Length > 0 Then
                    wDVACA = wDias(0)("dias_vacaciones")
                    wPVACA = wDVACA / 365 * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + wDiaExtra) * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS("PVAC").Total = wPVACA
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function
#End Region
#Region " METODO PROPV PROVISION_PRIMA_VACACIONES_ "
    ''' <summary>
    ''' Prorates vacation days like PVAC, with no extra day, and scales the result by
    ''' porcentaje_prima, which the row stores as a whole percentage. For example, 98.63 with a 25
    ''' percent prima gives about 24.66.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim wANTIGUEDAD As Integer = 0
            Dim wDvaca As Integer = 0
            Dim wPrima As Double = 0
            Dim wPropv As Double = 0
            Dim wDias() As DataRow

            wCONCEPTOS = mCONCEPTOS
            wANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            wDias = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & wANTIGUEDAD & "'")
            If wDias.Length > 0 Then
                wDvaca = wDias(0)("dias_vacaciones")
                ' The percentage is divided by 100 in the next line. A missing row leaves PROPV at
                ' 0.
                wPrima = wDias(0)("porcentaje_prima")
                wPropv = wDvaca / 365 * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (wPrima / 100)
            End If

            mCONCEPTOS("PROPV").Total = wPropv
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO SAR PROVISION_SAR_ " 'OK
    ''' <summary>
    ''' Uses the same day count as PINFP (Dias plus the extra day minus DAUS) at 2 percent. A wage
    ''' of 300 over 14 days gives 300 * 14 * 0.02 = 84.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : End With
            With mTRABAJADOR : End With
            With mPERIODO
                Dim wSAR As Double
                Dim wDiaDeMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim wDiaExtra As Integer = 0
                If wDiaDeMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    wDiaExtra = 1
                End If
                Dim wDiasDAUS As Integer = CInt(mCONCEPTOS("DAUS").Total)
                wSAR = mTRABAJADOR.SueldoIntegrado * (.Dias + wDiaExtra - wDiasDAUS) * (2 / 100)
                mCONCEPTOS("SAR").Total = wSAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
#End Region 'OK
#Region " METODO AYDE " 'OK
    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type "SAB" in company "003" and branch
    ''' "043". In every other case the existing AYDE total is left untouched, not reset.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : End With
            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim() = "SAB" Then
                        If .ClaveCompania.Trim() = "003" And .ClaveSucursal.Trim() = "043" Then
                            mCONCEPTOS("AYDE").Total = 210
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO PERC PERCEPCIONES " 'OK
    ''' <summary>
    ''' Rebuilds PERC and NOGR from scratch on every call, so running it twice does not double them.
    ''' Both are zeroed before the loop, which visits every concept in the collection.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' PERC sums only type-"P" concepts flagged Totaliza. Any PERC concept typed "P" with
            ' Totaliza set would add its own already-zeroed value, so it contributes nothing.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each wCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.Totaliza Then
                    With mCONCEPTOS("PERC")
                        .Total += wCONCEPTO.Total
                    End With
                End If
                ' NOGR ignores Totaliza. A type-"P" concept of class AJUSTE counts toward NOGR
                ' whether or not it also counts toward PERC.
                If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    With mCONCEPTOS("NOGR")
                        .Total += wCONCEPTO.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO DEDU DEDUCCIONES_ " 'OK
    ''' <summary>
    ''' Resets DEDU and then adds every type-"D" concept flagged Totaliza. It must run before the
    ''' net-pay methods that subtract DEDU.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each wCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If wCONCEPTO.TipoConcepto.Trim = "D" And wCONCEPTO.Totaliza Then
                    With mCONCEPTOS("DEDU")
                        .Total += wCONCEPTO.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO CHEQ NOMINA_ELECTRONICA_ " 'OK
    ''' <summary>
    ''' Net pay is PERC minus DEDU. All three payment concepts are zeroed first, and the net goes to
    ''' exactly one of TARJ, CHEQ or TOTA according to TipoPago, compared case-insensitively.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim wNE As Double
            wCONCEPTOS = mCONCEPTOS
            wNE = wCONCEPTOS("PERC").Total - wCONCEPTOS("DEDU").Total

            wCONCEPTOS("CHEQ").Total = 0
            wCONCEPTOS("TOTA").Total = 0
            wCONCEPTOS("TARJ").Total = 0

            ' A TipoPago other than the three listed leaves all three concepts at 0.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                wCONCEPTOS("TARJ").Total = wNE
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                wCONCEPTOS("CHEQ").Total = wNE
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                wCONCEPTOS("TOTA").Total = wNE
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO CHEQ NOMINA_ELECTRONICA_2 " 'OK
    ''' <summary>
    ''' Works like the method above, but also records an overdraft in SGIRO when deductions exist. A
    ''' negative net of -150 stores 150, and a positive net stores 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim wNE As Double
            Dim wSGIRO As Integer
            Dim wSOBREGIRO As Double
            With mPERIODO
                With mTRABAJADOR
                    wCONCEPTOS = mCONCEPTOS

                    wNE = wCONCEPTOS("PERC").Total - wCONCEPTOS("DEDU").Total
                    ' When DEDU is exactly 0, neither CreaSobreGiro nor SGIRO is touched, so SGIRO
                    ' keeps its previous value.
                    If wCONCEPTOS("DEDU").Total <> 0 Then
                        ' CreaSobreGiro receives the worker key, the period's current sequence,
                        ' the net amount and the period key.
                        wSGIRO = CLS_CONCEPTO.CreaSobreGiro(.Clave.Trim, mPERIODO.SecuenciaActual, wNE, mPERIODO.Clave.Trim)
                        If wNE < 0 Then
                            ' The negative net is still routed below to the payment concept
                            ' unchanged, so TARJ, CHEQ or TOTA can hold a negative amount.
                            wSOBREGIRO = wNE * -1
                            wCONCEPTOS("SGIRO").Total = wSOBREGIRO
                        Else
                            wCONCEPTOS("SGIRO").Total = 0
                        End If
                    End If

                    wCONCEPTOS("CHEQ").Total = 0
                    wCONCEPTOS("TOTA").Total = 0
                    wCONCEPTOS("TARJ").Total = 0

                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                        wCONCEPTOS("TARJ").Total = wNE
                    ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        wCONCEPTOS("CHEQ").Total = wNE
                    ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        wCONCEPTOS("TOTA").Total = wNE
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function
#End Region  'OK
#Region " METODO CHEQ1 MONEDA_EXTRANJERA_ " 'OK
    ''' <summary>
    ''' This method runs only for card or check payment and leaves CHEQ1 unchanged otherwise.
    ''' Instead of DEDU, it subtracts only the totals of concepts 51, 59, 65 and REDO from PERC.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                wCONCEPTOS = mCONCEPTOS
                wCONCEPTOS("CHEQ1").Total = wCONCEPTOS("PERC").Total - (wCONCEPTOS("51").Total + wCONCEPTOS("59").Total + wCONCEPTOS("65").Total + wCONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO TOTA NOMINA_EN_EFECTIVO_ " 'OK
    ''' <summary>
    ''' For cash payment, writes PERC minus DEDU into TOTA. Other payment types leave TOTA as it
    ''' was.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                wCONCEPTOS = mCONCEPTOS
                wCONCEPTOS("TOTA").Total = wCONCEPTOS("PERC").Total - wCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function
#End Region  'OK
#Region " METODO EXEN EXENTOS_NOMINA_ " 'OK
    ''' <summary>
    ''' Sums the Exento part of the qualifying concepts into EXEN, and the sum restarts from 0 on
    ''' each call.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wEXEN As Double = 0
            For Each wCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so a nonzero type-"P" concept qualifies, and concept
                ' "49" always qualifies whatever its type or total.
                If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.Total <> 0 Or wCONCEPTO.Clave.Trim = "49" Then
                    wEXEN += wCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = wEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO EXEN DEDUCIBLE_ " 'OK
    ''' <summary>
    ''' Splits EXEN into a deductible part, EXDED, and the remainder, EXNDE, using FactorSubcidio as
    ''' a percentage. With EXEN 1000 and a factor of 53, this gives 530 and 470, and the two parts
    ''' always add back to EXEN.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim wINPCIALF As Double
            wCONCEPTOS = mCONCEPTOS


            ' With a factor of 0, EXDED and EXNDE are not written and keep their previous values.
            If gPARAMS02.FactorSubcidio <> 0 Then
                'Calculando Porcentaje Inflacionario 
                wINPCIALF = gPARAMS02.FactorSubcidio / 100
                Dim wIMPORTE_DEDUCIBLE As Double = wCONCEPTOS("EXEN").Total * wINPCIALF
                Dim wIMPORTE_NO_DEDUCIBLE As Double = wCONCEPTOS("EXEN").Total - wIMPORTE_DEDUCIBLE
                wCONCEPTOS("EXDED").Total = wIMPORTE_DEDUCIBLE
                wCONCEPTOS("EXNDE").Total = wIMPORTE_NO_DEDUCIBLE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
#End Region  '   OK
#Region " METODO PGR1 PERCEPCION_GRAVADA_ " 'OK
    ''' <summary>
    ''' Groups the Gravado amounts of all concepts by their Reglamento number into three totals.
    ''' Reglamento values 80, 86 and 79 feed PGR1, PGR2 and PGR3, and any other value is ignored.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wPGR1 As Double = 0
            Dim wPGR2 As Double = 0
            Dim wPGR3 As Double = 0
            For Each wCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case wCONCEPTO.Reglamento
                    Case 80
                        wPGR1 += wCONCEPTO.Gravado
                    Case 86
                        wPGR2 += wCONCEPTO.Gravado
                    Case 79
                        wPGR3 += wCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = wPGR1
            mCONCEPTOS("PGR2").Total = wPGR2
            mCONCEPTOS("PGR3").Total = wPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function
#End Region
#Region " METODO DOS POR CIENTO SN " 'OK
    ''' <summary>
    ''' Builds three totals from scratch: 2%SN, B2%N and BIETU. 2%SN multiplies each qualifying
    ''' total directly by _2PorcientoSobreNomina, with no division by 100. B2%N collects the same
    ''' totals without the factor.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wCONCEPTO As String
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each wCONCEPTO_ As CLS_CONCEPTO In mCONCEPTOS
                ' The key and the list are wrapped in commas, so a key matches only as a whole
                ' entry of Conceptos2pSn, the last one included.
                wCONCEPTO = "," & wCONCEPTO_.Clave.Trim & ","

                ' Spaces are removed from the setting first, so "A, B" becomes ",A,B,". Key B
                ' matches, and key AB does not. InStr returns 0 when the key is absent, which
                ' makes the whole condition false; any nonzero position counts as true.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", wCONCEPTO) And wCONCEPTO_.TipoConcepto.Trim = "P" And wCONCEPTO_.Total <> 0 And wCONCEPTO_.Totaliza Then
                    mCONCEPTOS("2%SN").Total += (wCONCEPTO_.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += wCONCEPTO_.Total
                End If
                ' This test matches the whole key between commas and has no type, total or
                ' Totaliza filter, so any concept whose key is listed in ConceptosIETU is added.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & wCONCEPTO_.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS("BIETU").Total += wCONCEPTO_.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
End Namespace
