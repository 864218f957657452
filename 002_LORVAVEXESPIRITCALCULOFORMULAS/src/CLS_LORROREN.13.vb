Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

#Region "+Ayuda fiscal 2015+"


    '43. La provisi n por concepto de infonavit se formula: trabajador.SueldoIntegrado * (periodo.Dias - conceptos("DAUS").Total) * 0.05
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Each formula reports a failure in a message box and does not rethrow. The concept may be
        ' left unset or partly summed, and the run continues. No value is returned.
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_CONCEPTO
                With mCONCEPTOS
                    With mPERIODO
                        Dim intDiasDelMesC As Integer
                        Dim intSumaDia31C As Integer
                        ' Month length is taken from FechaInicial, so a period that crosses into
                        ' the next month is judged by its first month.
                        intDiasDelMesC = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        intSumaDia31C = 0
                        ' One extra day is counted only when the month of the period start has 31
                        ' days, the category starts with "Q", the period closes the month, the
                        ' worker type starts with "C" and PagoConfianza is on. And is used rather
                        ' than AndAlso, so every operand is evaluated.
                        If intDiasDelMesC = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            intSumaDia31C = 1
                        End If

                        Dim lng_TOTA As Integer
                        ' Assigning to an Integer rounds any fractional absence count.
                        lng_TOTA = mCONCEPTOS.Item("DAUS").Total
                        mCONCEPTO = mCONCEPTOS.Item("PINFP")
                        ' For an integrated wage of 500, 15 days plus 1, minus 2 absences: 500 *
                        ' 14 * 0.05 = 350.
                        mCONCEPTO.Total = (CDbl(mTRABAJADOR.SueldoIntegrado * (.Dias + intSumaDia31C - lng_TOTA) * 0.05))
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    '44. La provisi n por aguinaldo se formula: conceptos("DNOM").Total * trabajador.SueldoDiario
    'debe dividirse entre 365*15 div numero de dias que le corresponden de aguinaldo para calcular proporcional 
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim lng_antiguedad As Integer, lng_dias_vaca As Integer, lng_importe As Double = 0
        Dim dtrRows() As DataRow
        Try
            With mCONCEPTOS
                ' Completed years plus one gives the service year in progress. Hired in December
                ' with the period ending the next January gives 0 + 1 = 1.
                lng_antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'fecha fin de periodo
                ' Doubling apostrophes keeps a quote in the worker type from ending the filter
                ' string. When no row matches, the amount stays 0 and PROAG is still overwritten
                ' with 0.
                dtrRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lng_antiguedad & "'")
                If dtrRows.Length > 0 Then
                    ' Assigning to an Integer rounds any fractional table value.
                    lng_dias_vaca = dtrRows(0)("dias_aguinaldo")
                    ' The / operator is floating division, so 15 / 365 keeps its fraction. For 15
                    ' bonus days, 15 paid days and a daily wage of 300: 15 / 365 * 15 * 300 =
                    ' 184.93.
                    lng_importe = ((lng_dias_vaca / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTO = .Item("PROAG")
                mCONCEPTO.Total = lng_importe
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '45. La provisi n por concepto de aguinaldo se formula: ((trabajador.SueldoDiario) * (conceptos("DNOM").Total + conceptos("DPEND").Total)
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim lng_antiguedad As Integer, lng_dias_vaca As Integer, lng_importe As Double = 0
        Dim dtrRows() As DataRow
        Dim intDiasDelMesA As Integer
        Dim intSumaDia31A As Integer
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    With mPERIODO

                        intDiasDelMesA = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        intSumaDia31A = 0
                        intSumaDia31A = If(intDiasDelMesA = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza, 1, 0)
                    End With

                End With

                lng_antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'fecha fin de periodo
                dtrRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lng_antiguedad & "'")
                If dtrRows.Length > 0 Then
                    lng_dias_vaca = dtrRows(0)("dias_aguinaldo")
                    ' Unlike PROAG, this adds the extra 31st day to the paid days before
                    ' prorating.
                    lng_importe = ((lng_dias_vaca / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + intSumaDia31A)) * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTO = .Item("AGUI")
                mCONCEPTO.Total = lng_importe
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    '46. La provisi n por vacaciones se formula: (conceptos("DNOM").Total + conceptos("DPEND").Total) * trabajador.SueldoDiario
    'debe de ser proporcional es decir se divide entre 365 multiplicado por lo numero de dias que le corresponden de vacaciones
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim lng_antiguedad As Integer, lng_dias_vaca As Integer, lng_importe As Double = 0
        Dim dtrRows() As DataRow
        Dim intDiasDelMesA As Integer
        Dim intSumaDia31A As Integer
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    With mPERIODO

                        intDiasDelMesA = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        intSumaDia31A = 0
                        intSumaDia31A = If(intDiasDelMesA = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza, 1, 0)
                    End With

                End With

                lng_antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'fecha fin de periodo
                dtrRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lng_antiguedad & "'")
                If dtrRows.Length > 0 Then
                    ' This uses dias_vacaciones and the extra 31st day, with no premium factor;
                    ' PROPV applies the premium separately.
                    lng_dias_vaca = dtrRows(0)("dias_vacaciones")
                    lng_importe = ((lng_dias_vaca / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + intSumaDia31A)) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = lng_importe
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    '47. La provisi n por prima vacacional se formula: (conceptos("DNOM").Total + conceptos("DPEND").Total) * trabajador.SueldoDiario *0.25
    'debe de ser proporcional es decir se divide entre 365 multiplicado por lo numero de dias que le corresponden de vacaciones, esto multiplicado 
    'por el factor de prima (0.25)
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim lng_antiguedad As Integer, lng_dias_vaca As Integer, lng_importe As Double = 0, dbl_factor_prima As Double = 0
        Dim dtrRows() As DataRow
        Try
            With mCONCEPTOS
                lng_antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'fecha fin de periodo
                dtrRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lng_antiguedad & "'")
                If dtrRows.Length > 0 Then
                    lng_dias_vaca = dtrRows(0)("dias_vacaciones")
                    dbl_factor_prima = dtrRows(0)("porcentaje_prima")
                    ' porcentaje_prima is stored as a percentage, so 25 becomes 0.25. For 12
                    ' vacation days, 15 paid days and a daily wage of 300: 12 / 365 * 15 * 300 *
                    ' 0.25 = 36.99.
                    lng_importe = ((lng_dias_vaca / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (dbl_factor_prima / 100)
                End If
                .Item("PROPV").Total = lng_importe
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    '48. La provisi n por concepto de SAR se formula: conceptos("SAR").Total = trabajador.SueldoIntegrado * (periodo.Dias - conceptos("DAUS").Total) * 0.02
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCONCEPTO As CLS_CONCEPTO
                With mCONCEPTOS
                    With mPERIODO
                        Dim intDiasDelMesS As Integer
                        Dim intSumaDia31S As Integer
                        Dim lng_TOTA As Integer
                        intDiasDelMesS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        intSumaDia31S = 0

                        If intDiasDelMesS = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            intSumaDia31S = 1
                        End If
                        lng_TOTA = mCONCEPTOS.Item("DAUS").Total
                        mCONCEPTO = mCONCEPTOS.Item("SAR")
                        ' This uses the same day count as PINFP at 2%. For a wage of 500 and 14
                        ' days: 500 * 14 * 0.02 = 140.
                        mCONCEPTO.Total = (CDbl(mTRABAJADOR.SueldoIntegrado * (.Dias + intSumaDia31S - lng_TOTA) * 0.02))
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AYDE Deportes"

    '49. Esta formula asigna 210 de AYDE a los trabajadores activos de tipo SAB de la compania 003, sucursal 043
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dbl_AYDE As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' When any condition fails, AYDE is not written and keeps its prior value.
                    If .Activo Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS.Item("AYDE").Total = 210

                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    '50. Las percepciones se calculan sumando los siguientes conceptos
    'motor ACH: Percepciones = Suma ( conceptos de tipo percepci n y que totalizan ) 
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' PERC and NOGR are reset before summing so that repeated runs do not accumulate.
                ' NOGR takes P concepts of class AJUSTE whether or not they totalize, so an
                ' adjustment can count in both.
                .Item("PERC").Total = 0
                'Int. Nom. Elec.
                .Item("NOGR").Total = 0
                Dim mConcepto As CLS_CONCEPTO

                For Each mConcepto In mCONCEPTOS
                    If mConcepto.TipoConcepto.Trim = "P" And mConcepto.Totaliza Then
                        With .Item("PERC")
                            .Total = .Total + CDbl(mConcepto.Total)
                        End With
                    End If
                    If mConcepto.TipoConcepto.Trim = "P" And mConcepto.ClaseCon.Trim = "AJUSTE" Then
                        With .Item("NOGR")
                            .Total = .Total + CDbl(mConcepto.Total)
                        End With
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    '50. Las deducciones se calculan sumando los siguientes conceptos
    '-Motore ACH: Deducciones = Suma ( conceptos de tipo deducci n y que totalizan ) 
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDEDU As CLS_CONCEPTO
        Dim mConcepto As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                .Item("DEDU").Total = 0
                For Each mConcepto In mCONCEPTOS
                    If mConcepto.TipoConcepto.Trim = "D" And mConcepto.Totaliza Then
                        mDEDU = .Item("DEDU")
                        mDEDU.Total = mDEDU.Total + mConcepto.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    '51 Los cheques son iguales a
    'cheques  = Percepciones  -  Deducciones
    'X motor ACH
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dblCHEQ As Double
                ' This must run after PERC and DEDU are summed. A negative net is written as is.
                dblCHEQ = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0 'Efectivo
                .Item("TARJ").Total = 0
                ' A payment type other than these three leaves CHEQ, TOTA and TARJ all at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = dblCHEQ
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = dblCHEQ
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = dblCHEQ
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    'X motor Crystal 
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dblCHEQ As Double
                Dim dblCHEQCANTIDAD As Double
                Dim intSobre As Integer
                dblCHEQ = .Item("PERC").Total - .Item("DEDU").Total

                With mTRABAJADOR
                    With mPERIODO
                        ' When DEDU is zero this block is skipped, and SGIRO keeps whatever value
                        ' it held before.
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' Inside this With, .SecuenciaActual and .Clave belong to the period,
                            ' while the first key is the worker's.
                            intSobre = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, dblCHEQ, .Clave.Trim)
                            If dblCHEQ < 0 Then
                                ' SGIRO carries the overdraft as a positive amount, so a net of
                                ' -120.50 gives 120.50.
                                dblCHEQCANTIDAD = dblCHEQ * -1
                                mCONCEPTOS.Item("SGIRO").Total = dblCHEQCANTIDAD
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If

                    End With
                End With

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0 'Efectivo
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = dblCHEQ
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = dblCHEQ
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = dblCHEQ
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    '52 Los cheques de moneda extranjera son iguales a
    'mDblNumeroImporte = c.Item("PERC").Total - (c.Item("51").Total + c.Item("59").Total + c.Item("65").Total + c.Item("REDO").Total)
    'los cheques nomina en efectivo son igual a
    'conceptos ("PERC").Total - conceptos ("DEDU").Total
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Cash payers are skipped, and CHEQ1 then keeps its previous value. Only
                    ' concepts 51, 59, 65 and REDO are subtracted, not the whole of DEDU.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    '53 Las totales de la nomina en efectivo son iguales a conceptos("PERC").Total - conceptos("DEDU").Total
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' For any other payment type, TOTA is not touched here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function


    '54. Los EXENTOS DE LA nomina se calculan sumando las percepciones exentas con el siguiente c digo
    ' mCONCEPTOS("EXEN").Total
    'motor ACH: Percepciones = Suma ( conceptos de tipo percepci n y que totalizan ) 
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim dblImporteExento As Double = 0
            For Each mConcepto In mCONCEPTOS
                ' And binds tighter than Or, so concept 49 adds its Exento whatever its type or
                ' total, while every other concept needs type P and a nonzero total.
                If mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0 Or mConcepto.Clave.Trim = "49" Then
                    dblImporteExento += mConcepto.Exento
                End If
            Next
            ' EXEN is written only after the loop, so a failure partway through leaves EXEN
            ' unchanged.
            mCONCEPTOS.Item("EXEN").Total = dblImporteExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '==49 Monto exento deducible del sobresueldo sobre la despensa que se otorga a los trabajadores
    '====== A las Exentos de la nomina se resta el porcentaje que indica el parametro subsidio extra en el parametro 32 de pagos variables
    '55. 40 por ciento para las zonas fronterizas y 50 por ciento para el resto del pais
    '=== Esto se agrego por ordendel jefe de sistemas de corporativo
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim exendeducible As Double
        Dim dblFactor As Double
        Try
            With mCONCEPTOS
                ' A factor of zero leaves EXDED and EXNDE at their previous values. FactorSubcidio
                ' is a percentage, so EXEN 1000 with a factor of 40 gives EXDED 400 and EXNDE 600.
                ' EXEN must be computed before this runs.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    dblFactor = gPARAMS02.FactorSubcidio / 100
                    exendeducible = .Item("EXEN").Total * dblFactor
                    .Item("EXDED").Total = exendeducible
                    .Item("EXNDE").Total = .Item("EXEN").Total - exendeducible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    '====== PGR1 Percepcion Gravada
    '56. Al conepto 199  PGR1 Percepcion gravada 1, le asigno el total  gravado del reglamento 80
    '57. Al conepto  vale,  PGR3 Percepcion gravada 3, le asigno el total  gravado del reglamento 79
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim dblPGR1 As Double = 0 'Reglamento=80
            Dim dblPGR2 As Double = 0 'Reglamento=86
            Dim dblPGR3 As Double = 0 'Reglamento=79
            For Each mConcepto In mCONCEPTOS
                ' Any other Reglamento value is ignored. The three totals are overwritten on each
                ' run, so a rule with no matching concepts yields 0.
                Select Case mConcepto.Reglamento
                    Case Is = 80
                        dblPGR1 += mConcepto.Gravado
                    Case Is = 86
                        dblPGR2 += mConcepto.Gravado
                    Case Is = 79
                        dblPGR3 += mConcepto.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = dblPGR1
            mCONCEPTOS.Item("PGR2").Total = dblPGR2
            mCONCEPTOS.Item("PGR3").Total = dblPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    '63 Dedudcion del 2 por ciento Parametro  Num.7 
    'Conceptos que se suman en el 2% sobre nomina y tambi n en la base del 2% left (Conept,....)+","
    'Esto se suma en el concepto 497 al conepto 248
    '2% sobre nomina y de la base del 2% 
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' All three totals are reset first, so calling this again does not add the same
                ' concepts twice.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0
                ''2% nomina bases del 2%
                Dim mCONCEPTO As CLS_CONCEPTO
                Dim strCONC2P As String
                For Each mCONCEPTO In mCONCEPTOS
                    strCONC2P = mCONCEPTO.Clave.Trim & ","
                    ' InStr returns a position, and a bitwise And with True (-1) keeps it nonzero,
                    ' so any match counts as found. The list is wrapped in commas and the key is
                    ' searched between commas, so only a whole key in Conceptos2pSn matches.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & strCONC2P) And mCONCEPTO.TipoConcepto.Trim = "P" _
                    And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                        With .Item("2%SN")
                            ' The rate is multiplied as stored, unlike FactorSubcidio and
                            ' porcentaje_prima, which are divided by 100. B2%N receives the same
                            ' base without the rate applied.
                            .Total = .Total + (CDbl(mCONCEPTO.Total) * gPARAMS02._2PorcientoSobreNomina)
                        End With
                        With .Item("B2%N")
                            .Total = .Total + CDbl(mCONCEPTO.Total)
                        End With
                    End If
                    ' Here too only a whole key matches, and a concept counts toward BIETU
                    ' whatever its type, total or Totaliza flag.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") <> 0 Then
                        With .Item("BIETU")
                            .Total = .Total + CDbl(mCONCEPTO.Total)
                        End With
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
