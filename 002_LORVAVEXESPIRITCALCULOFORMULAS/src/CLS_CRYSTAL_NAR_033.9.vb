' Computes payroll deduction concepts by writing each concept's Total in the shared concept
' collection, which every method receives and changes in place. Most methods first check whether
' the concept was captured by hand and then copy a captured value. Otherwise they apply a rule
' based on the worker's company, branch, category and type, on period flags such as month or
' bimester end, and on accumulated amounts from the annual collection. Some rules read the Totals
' of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must be calculated earlier in the
' run. Each method catches its own exceptions and shows them in a message box, leaving the Total
' as it was, and none of them returns a value.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 56A to the first nonzero capture, checked in the order Cap1, Cap2, Cap3. When
    ''' all three are zero, the Total is not touched and keeps whatever value it already had.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS

            ' Example: Cap1 = 0, Cap2 = 150 and Cap3 = 200 gives a Total of 150. Cap3 is only
            ' reached when both earlier captures are zero.
            If _CONCEPTOS("56A").Cap1 <> 0 Then
                _CONCEPTOS("56A").Total = _CONCEPTOS("56A").Cap1
            ElseIf _CONCEPTOS("56A").Cap2 <> 0 Then
                _CONCEPTOS("56A").Total = _CONCEPTOS("56A").Cap2
            ElseIf _CONCEPTOS("56A").Cap3 <> 0 Then
                _CONCEPTOS("56A").Total = _CONCEPTOS("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same first-nonzero rule as 56A to concept 56C, and likewise leaves the Total
    ''' unchanged when all three captures are zero.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim _CONCEPTOS = mCONCEPTOS

            If _CONCEPTOS("56C").Cap1 <> 0 Then
                _CONCEPTOS("56C").Total = _CONCEPTOS("56C").Cap1
            ElseIf _CONCEPTOS("56C").Cap2 <> 0 Then
                _CONCEPTOS("56C").Total = _CONCEPTOS("56C").Cap2
            ElseIf _CONCEPTOS("56C").Cap3 <> 0 Then
                _CONCEPTOS("56C").Total = _CONCEPTOS("56C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues for concept 58. A captured Cap1 wins outright. Otherwise the worker either gets
    ''' the flat parameter amount or, if in category S, a company-specific formula. The Total is
    ''' never reset here, so a worker who matches no branch keeps the concept's prior Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            Dim _PERIODO = mPERIODO
            Dim _TRABAJADOR = mTRABAJADOR
            Dim _ANUALES = mANUALES
            ' IIf picks the daily UMA when the concept's AplicaUma flag is "SI" and the DF minimum
            ' wage otherwise. In this method the value is only used for company 012.
            Dim _UMA As Double = IIf(_CONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Capturado takes precedence over every rule below; only Cap1 is used, even if Cap2 or
            ' Cap3 hold values.
            If _CONCEPTOS("58").Capturado Then
                _CONCEPTOS("58").Total = _CONCEPTOS("58").Cap1
            Else
                ' In VB, And binds tighter than Or and neither short-circuits. So the flat amount
                ' applies either when the worker is category S with a nonzero parameter and a
                ' company outside 001, 002, 003, 004, 006 and 012, or, on its own, when the
                ' company is 005 with a branch other than 005. Every Trim call runs, so a Nothing
                ' field raises an error caught below.
                If _TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (_TRABAJADOR.ClaveCompania.Trim <> "001" And _TRABAJADOR.ClaveCompania.Trim <> "002" And _TRABAJADOR.ClaveCompania.Trim <> "003" And _TRABAJADOR.ClaveCompania.Trim <> "004" And _TRABAJADOR.ClaveCompania.Trim <> "006" And _TRABAJADOR.ClaveCompania.Trim <> "012") Or (_TRABAJADOR.ClaveCompania.Trim = "005" And _TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    _CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                Else
                    ' Reached by category S workers whose company is in the excluded list, by
                    ' company 005 branch 005, and by non-S workers, whom this If skips, leaving
                    ' their Total untouched.
                    If _TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Mid(...,1,2) <> "SM" excludes any worker type that starts with SM.
                        ' Example: SueldoDiario 300 and DNOM 7 give 300 * 0.03 * 7 = 63.
                        If _TRABAJADOR.ClaveCompania.Trim = "001" And Mid(_TRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            _CONCEPTOS("58").Total = _TRABAJADOR.SueldoDiario * 0.03 * _CONCEPTOS("DNOM").Total
                        End If

                        ' Company 002 uses 2% of the daily salary per paid day instead of 3%. For
                        ' example, 300 * 0.02 * 7 = 42.
                        If _TRABAJADOR.ClaveCompania.Trim = "002" And Mid(_TRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            _CONCEPTOS("58").Total = _TRABAJADOR.SueldoDiario * 0.02 * _CONCEPTOS("DNOM").Total
                        End If

                        If _TRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' Company 003 has no worker-type exclusion and counts vacation and
                            ' pending days along with DNOM. For example, 300 * 0.03 * (7 + 2 + 1)
                            ' = 90.
                            _CONCEPTOS("58").Total = _TRABAJADOR.SueldoDiario * 0.03 * (_CONCEPTOS("DNOM").Total + _CONCEPTOS("DVAC").Total + _CONCEPTOS("DPEND").Total)
                        End If

                        ' Company 004 (type not SMA) pays the flat amount in the period that
                        ' starts the month.
                        If _TRABAJADOR.ClaveCompania.Trim = "004" And _TRABAJADOR.TipoTrabajador.Trim <> "SMA" And _PERIODO.IsMesInicio Then
                            _CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' At month end, company 004 pays the flat amount again only if nothing has
                        ' been accumulated for 58 in the month yet. If the month-start charge was
                        ' made, this period adds nothing.
                        If _TRABAJADOR.ClaveCompania.Trim = "004" And _TRABAJADOR.TipoTrabajador.Trim <> "SMA" And _ANUALES("58").AcumuladoMensual = 0 And _PERIODO.IsMesFin Then
                            _CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' Company 005 branch 005 is charged only in the month-end period.
                        If _TRABAJADOR.ClaveCompania.Trim = "005" And _TRABAJADOR.ClaveSucursal.Trim = "005" And _PERIODO.IsMesFin Then
                            _CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' Company 006 uses the same 2% formula as company 002, but without the SM
                        ' type exclusion.
                        If _TRABAJADOR.ClaveCompania.Trim = "006" Then
                            _CONCEPTOS("58").Total = _TRABAJADOR.SueldoDiario * 0.02 * _CONCEPTOS("DNOM").Total
                        End If

                        If _TRABAJADOR.ClaveCompania.Trim = "012" Then
                            ' Company 012 is charged half the daily reference value chosen above.
                            ' With a reference value of 100, the Total would be 50.
                            _CONCEPTOS("58").Total = _UMA / 2
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life insurance charge for concept 58A, applied only to companies 009 and 012 and only to
    ''' category S. For other workers the Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            Dim _ANUALES = mANUALES
            Dim _PERIODO = mPERIODO
            Dim _TRABAJADOR = mTRABAJADOR

            If _TRABAJADOR.ClaveCompania.Trim = "009" Or _TRABAJADOR.ClaveCompania.Trim = "012" Then
                If _TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If _CONCEPTOS("58A").Capturado Then
                        _CONCEPTOS("58A").Total = _CONCEPTOS("58A").Cap1
                    Else
                        ' The monthly cap is 69. Ordinary periods charge half of it, and at month
                        ' end the charge tops the month up to 69. For example, 34.5 already
                        ' accumulated gives 69 - 34.5 = 34.5. The top-up applies only while the
                        ' accumulated amount is below 69; at month end with the cap already
                        ' reached nothing is charged, and ordinary periods charge the flat 34.5.
                        If _PERIODO.IsMesFin And _ANUALES("58A").AcumuladoMensual < 69 Then
                            _CONCEPTOS("58A").Total = 69 - _ANUALES("58A").AcumuladoMensual
                        ElseIf _PERIODO.IsMesFin Then
                            _CONCEPTOS("58A").Total = 0
                        Else
                            _CONCEPTOS("58A").Total = 34.5

                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same structure as 58A with a monthly cap of 5 and 2.5 per ordinary period. There is no
    ''' separate zero branch, so a month-end period whose accumulated amount is already 5 or more
    ''' falls to the Else and charges 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            Dim _ANUALES = mANUALES
            Dim _PERIODO = mPERIODO
            Dim _TRABAJADOR = mTRABAJADOR

            If _TRABAJADOR.ClaveCompania.Trim = "009" Or _TRABAJADOR.ClaveCompania.Trim = "012" Then
                If _TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If _CONCEPTOS("58B").Capturado Then
                        _CONCEPTOS("58B").Total = _CONCEPTOS("58B").Cap1
                    Else
                        ' Example: 2.5 accumulated at month end gives 5 - 2.5 = 2.5. With nothing
                        ' accumulated, the charge is the full 5.
                        If _PERIODO.IsMesFin And _ANUALES("58B").AcumuladoMensual < 5 Then
                            _CONCEPTOS("58B").Total = 5 - _ANUALES("58B").AcumuladoMensual
                        Else
                            _CONCEPTOS("58B").Total = 2.5

                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Dining room deduction for concept 59. Captured values come first. Otherwise category C
    ''' workers and company 009 workers are charged the sum of concepts 40 and 41, so those two must
    ''' already be computed.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            Dim _TRABAJADOR = mTRABAJADOR
            Dim _PERIODO = mPERIODO
            Dim _UMA As Double = IIf(_CONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim _UMAxDias As Double = _UMA * 2 * 1.2

            ' The reset to zero means a worker who matches no rule ends with 0 rather than a value
            ' left from an earlier calculation.
            _CONCEPTOS("59").Total = 0.0#

            If _CONCEPTOS("59").Capturado Then
                ' Cap1 is taken as an amount. Cap2 is used only when Cap1 is zero.
                If _CONCEPTOS("59").Cap1 <> 0 Then
                    _CONCEPTOS("59").Total = _CONCEPTOS("59").Cap1

                ElseIf _CONCEPTOS("59").Cap2 <> 0 Then
                    ' Cap2 is a count multiplied by the food parameter. For example, 4 * 25 = 100.
                    _CONCEPTOS("59").Total = _CONCEPTOS("59").Cap2 * gPARAMS02.Alimentos

                Else
                    _CONCEPTOS("59").Total = 0.0#

                End If
            Else
                ' Company 009 gets the same formula below, so a category C worker in company 009
                ' simply gets the same value written twice.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then _CONCEPTOS("59").Total = _CONCEPTOS("40").Total + _CONCEPTOS("41").Total

                If _TRABAJADOR.ClaveCompania.Trim = "009" Then
                    _CONCEPTOS("59").Total = _CONCEPTOS("40").Total + _CONCEPTOS("41").Total

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life insurance for concept 60A. The Total is reset to zero first, then set from the capture
    ''' or from the union parameter for category S workers in specific company and branch pairs.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            Dim _TRABAJADOR = mTRABAJADOR
            _CONCEPTOS("60A").Total = 0.0#

            If _CONCEPTOS("60A").Capturado Then
                _CONCEPTOS("60A").Total = _CONCEPTOS("60A").Cap1
            Else
                If _TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If _TRABAJADOR.ClaveCompania.Trim = "005" And _TRABAJADOR.ClaveSucursal.Trim = "005" Then
                        ' Company 005 branch 005 pays the parameter once per period.
                        _CONCEPTOS("60A").Total = gPARAMS02.SeguroVidaSindicato
                    ElseIf (_TRABAJADOR.ClaveCompania.Trim = "021" Or _TRABAJADOR.ClaveCompania.Trim = "022") And (_TRABAJADOR.ClaveSucursal.Trim = "021" Or _TRABAJADOR.ClaveSucursal.Trim = "022") Then
                        ' Here the parameter is a per-day rate. For example, 10 * 14 DNOM days =
                        ' 140.
                        _CONCEPTOS("60A").Total = gPARAMS02.SeguroVidaSindicato * _CONCEPTOS("DNOM").Total
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Advance on salary for concept 61. It is computed on every call regardless of Capturado. Cap1
    ''' scales the daily salary and Cap2 adds a fixed amount. For example, 250 * 2 + 100 = 600. With
    ''' both captures zero, the Total becomes 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            Dim _TRABAJADOR = mTRABAJADOR
            _CONCEPTOS("61").Total = (_TRABAJADOR.SueldoDiario * _CONCEPTOS("61").Cap1) + _CONCEPTOS("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund loan for concept 63: only a captured Cap1 is used. Without a capture, the Total
    ''' stays as it was.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS

            If _CONCEPTOS("63").Capturado Then _CONCEPTOS("63").Total = _CONCEPTOS("63").Cap1

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other deductions for concept 65 follow the capture-only pattern: Cap1 when captured,
    ''' otherwise no change.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("65").Capturado Then _CONCEPTOS("65").Total = _CONCEPTOS("65").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Funeral fund for concept 65A: a captured Cap1, or else a fixed 5 per period for category S
    ''' workers of company 001 whose type is not SMA.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            Dim _TRABAJADOR = mTRABAJADOR

            If _CONCEPTOS("65A").Capturado Then
                _CONCEPTOS("65A").Total = _CONCEPTOS("65A").Cap1
            Else
                ' Unlike the union dues rule, this type check is an exact comparison with "SMA",
                ' so other types starting with SM are still charged.
                If _TRABAJADOR.CategoriaFactor.Trim = "S" And _TRABAJADOR.ClaveCompania.Trim = "001" And _TRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    _CONCEPTOS("65A").Total = 5
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Petty cash advance for concept 65B: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("65B").Capturado Then _CONCEPTOS("65B").Total = _CONCEPTOS("65B").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Call charges for concept 65C: only a captured Cap1 is used, otherwise the Total is
    ''' unchanged.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("65C").Capturado Then _CONCEPTOS("65C").Total = _CONCEPTOS("65C").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Card replacement for concept 65F: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("65F").Capturado Then _CONCEPTOS("65F").Total = _CONCEPTOS("65F").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing insurance for concept 66, charged only when concept 56 has a nonzero Total. Concept
    ''' 56 must therefore be calculated first. Without a capture, the bimestral policy amount is
    ''' spread over the bimester's periods and topped up at bimester end.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR = mTRABAJADOR
            Dim _PERIODO = mPERIODO
            Dim _CONCEPTOS = mCONCEPTOS
            Dim _ANUALES = mANUALES

            ' If 56 is zero, 66 is forced to zero even when a value was captured.
            If _CONCEPTOS("56").Total <> 0 Then
                If _CONCEPTOS("66").Capturado Then
                    ' Same first-nonzero order as 56A: Cap1, Cap2, then Cap3.
                    If _CONCEPTOS("66").Cap1 <> 0 Then
                        _CONCEPTOS("66").Total = _CONCEPTOS("66").Cap1
                    ElseIf _CONCEPTOS("66").Cap2 <> 0 Then
                        _CONCEPTOS("66").Total = _CONCEPTOS("66").Cap2
                    ElseIf _CONCEPTOS("66").Cap3 <> 0 Then
                        _CONCEPTOS("66").Total = _CONCEPTOS("66").Cap3
                    Else
                        ' Reached only when all three captures are zero, so this writes 0.
                        _CONCEPTOS("66").Total = _CONCEPTOS("66").Cap1
                    End If
                Else
                    ' Once the bimestral accumulation reaches the policy amount, no further charge
                    ' is made in that bimester.
                    If _ANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If _PERIODO.IsBimestreFin Then
                            ' At bimester end the charge is the remaining difference. For example,
                            ' a policy of 30 with 22.5 already accumulated gives 7.5.
                            _CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - _ANUALES("66").AcumuladoBimestral
                        Else
                            ' Ordinary periods charge an even share. For example, a policy of 30
                            ' over 4 periods gives 7.5 each.
                            _CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit / _PERIODO.PeriodosBimestre
                        End If

                    Else
                        _CONCEPTOS("66").Total = 0
                    End If
                End If
            Else
                _CONCEPTOS("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing deduction for concept 67: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("67").Capturado Then _CONCEPTOS("67").Total = _CONCEPTOS("67").Cap1
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Responsibilities deduction for concept 68: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("68").Capturado Then _CONCEPTOS("68").Total = _CONCEPTOS("68").Cap1
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Dentist deduction for concept 68A: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("68A").Capturado Then _CONCEPTOS("68A").Total = _CONCEPTOS("68A").Cap1

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Store deduction for concept 69: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("69").Capturado Then _CONCEPTOS("69").Total = _CONCEPTOS("69").Cap1

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Car insurance for concept 70: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("70").Capturado Then _CONCEPTOS("70").Total = _CONCEPTOS("70").Cap1

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Footwear deduction for concept 71D: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("71D").Capturado Then _CONCEPTOS("71D").Total = _CONCEPTOS("71D").Cap1

        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 72 follows the capture-only pattern.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("72").Capturado Then _CONCEPTOS("72").Total = _CONCEPTOS("72").Cap1

        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Equipment replacement fee for concept 73: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("73").Capturado Then _CONCEPTOS("73").Total = _CONCEPTOS("73").Cap1

        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uniforms for concept 74: only a captured Cap1 is used.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("74").Capturado Then _CONCEPTOS("74").Total = _CONCEPTOS("74").Cap1

        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Dining deductions for concept 75 are capture-only. This is separate from the rule-based
    ''' concept 59.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS = mCONCEPTOS
            If _CONCEPTOS("75").Capturado Then _CONCEPTOS("75").Total = _CONCEPTOS("75").Cap1

        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

End Class
