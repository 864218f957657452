' Computes payroll deduction amounts, one function per concept code, by writing the Total of that
' code's entry in the worker's concept collection mCONCEPTOS. Most functions follow one pattern:
' if the entry is flagged Capturado, the manually captured Cap1 becomes the Total; otherwise a
' rule picks the amount from the worker's category, company or branch key, period flags, global
' parameters in gPARAMS02, or amounts already accumulated in mANUALES. Several rules read totals
' of other concepts ("40", "41", "56", "DNOM"), so those concepts must be calculated earlier in
' the same run or stale values are used. Each function catches its own exceptions and reports them
' in a message box, so a failure leaves that concept's Total at whatever it held when the error
' occurred.
Imports System.Windows.Forms
Imports System.Math
Imports Espirit.Publico
Imports Procnasa.Procesos
Imports Procnasa.Interface
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

#Region "COL"

    ''' <summary>
    ''' Takes the first nonzero value among Cap1, Cap2 and Cap3, in that order; for example Cap1 = 0
    ''' and Cap2 = 150 gives Total 150. When all three are zero the Total is not reset and keeps its
    ''' previous value.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount wins; otherwise only workers whose trimmed CategoriaFactor is "S" get the
    ''' fixed amount gPARAMS02.CuotaSindicalMonto. For any other category the Total is left
    ''' untouched, not zeroed.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mSalarioMinimo As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies "009" or "012" and category "S"; all other workers keep their
    ''' existing Total. The monthly charge of 69 is spread across the month: every period that is
    ''' not month-end charges 69 / 2 = 34.5, and the month-end period charges whatever is still
    ''' missing from 69, floored at zero.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                If mTRABAJADOR_.ClaveCompania.Trim = "009" Or mTRABAJADOR_.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If mPERIODO_.IsMesFin Then
                                ' AcumuladoMensual holds what was already charged this month, so
                                ' the remainder completes the month exactly. For example, 34.5
                                ' accumulated gives 34.5, and 80 accumulated gives Max(0, -11) = 0
                                ' instead of a refund.
                                .Item("58A").Total = Max(0.0, 69 - mANUALES_.Item("58A").AcumuladoMensual)
                            Else
                                .Item("58A").Total = 69 / 2
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same company, category and month-end rules as concept 58A, but with a monthly
    ''' amount of 5. A non-final period charges 2.5. At month-end, 2.5 already accumulated gives 5 -
    ''' 2.5 = 2.5, and 5 or more gives 0.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                If mTRABAJADOR_.ClaveCompania.Trim = "009" Or mTRABAJADOR_.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mPERIODO_.IsMesFin Then
                                .Item("58B").Total = Max(0.0, 5 - mANUALES_.Item("58B").AcumuladoMensual)
                            Else
                                .Item("58B").Total = 5 / 2
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Total is zeroed first, so a worker matching no branch ends with 0 rather than a value
    ''' left over from an earlier run. When captured, a nonzero Cap1 is taken as an amount.
    ''' Otherwise a nonzero Cap2 is multiplied by gPARAMS02.Alimentos; for example, Cap2 = 3 and
    ''' Alimentos = 20 give 60.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mSalarioMinimo As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mRegla80 As Double = mSalarioMinimo * 2 * 1.2
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    Dim mUsoComedor As String = ""
                    ' Single quotes in the worker key are doubled, because DataTable.Select parses
                    ' the filter as an expression and an unescaped quote would end the string
                    ' literal and make the filter fail.
                    Dim mDatosExtrasFiles() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave.Trim.Replace("'", "''") & "'")
                    If mDatosExtrasFiles.Length > 0 Then
                        ' Only the first matching row is read. A DBNull column, or no matching row
                        ' at all, leaves mUsoComedor as an empty string.
                        mUsoComedor = IIf(Not IsDBNull(mDatosExtrasFiles(0).Item("uso_comedor")), mDatosExtrasFiles(0).Item("uso_comedor"), "")
                    End If
                    ' Only a value whose first letter is "N" (case-insensitive) skips the charge.
                    ' An empty or missing value does not start with "N", so workers without extra
                    ' data are charged by default.
                    If Mid(mUsoComedor.Trim.ToUpper, 1, 1) <> "N" Then
                        ' The dining charge equals the current totals of concepts "40" and "41".
                        ' Those concepts must already be calculated for this worker, or their
                        ' earlier values are used.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Total is reset to 0 first. Without a captured value, only category "S" workers in
    ''' company "005" and branch "005" receive gPARAMS02.SeguroVidaSindicato; everyone else stays at
    ''' 0.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        If mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs regardless of the Capturado flag. Cap1 multiplies the worker's daily salary and Cap2 is
    ''' added as a flat amount. For example, SueldoDiario 300, Cap1 2 and Cap2 100 give 700, and
    ''' zero captures give 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                .Item("61").Total = mTRABAJADOR_.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept: the captured Cap1 is copied when the entry is flagged, and otherwise
    ''' the Total is not touched. Most of the functions below follow this same pattern, differing
    ''' only in the concept code.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a captured value, only category "S" workers of company "001" whose TipoTrabajador is
    ''' not "SMA" get the fixed amount 5. The Total is not reset, so other workers keep their
    ''' previous value.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" And mTRABAJADOR_.ClaveCompania.Trim = "001" And mTRABAJADOR_.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This concept is charged only while concept "56" has a nonzero Total; otherwise it is forced
    ''' to 0. Concept "56" must therefore be calculated before this function runs.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            If mCONCEPTOS_.Item("56").Total <> 0 Then
                ' Captured values are tried in order Cap1, Cap2, Cap3, and the first nonzero one
                ' wins.
                If mCONCEPTOS_.Item("66").Capturado Then
                    If mCONCEPTOS_.Item("66").Cap1 <> 0 Then
                        mCONCEPTOS_.Item("66").Total = mCONCEPTOS_.Item("66").Cap1
                    ElseIf mCONCEPTOS_.Item("66").Cap2 <> 0 Then
                        mCONCEPTOS_.Item("66").Total = mCONCEPTOS_.Item("66").Cap2
                    ElseIf mCONCEPTOS_.Item("66").Cap3 <> 0 Then
                        mCONCEPTOS_.Item("66").Total = mCONCEPTOS_.Item("66").Cap3
                    Else
                        ' Cap1 is known to be zero in this branch, so all-zero captures produce a
                        ' Total of 0.
                        mCONCEPTOS_.Item("66").Total = mCONCEPTOS_.Item("66").Cap1
                    End If
                Else
                    ' Once the bimestral accumulation reaches or exceeds the policy amount,
                    ' nothing more is charged in that bimestre.
                    If mANUALES_.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' Non-final periods charge an equal share of the policy, and the
                        ' bimestre's last period charges the exact remainder. For example, with
                        ' policy 30 and PeriodosBimestre 4, each non-final period charges 7.5; at
                        ' bimestre end with 22.5 accumulated, the charge is 30 - 22.5 = 7.5.
                        If mPERIODO_.IsBimestreFin Then
                            mCONCEPTOS_.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES_.Item("66").AcumuladoBimestral
                        Else
                            mCONCEPTOS_.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO_.PeriodosBimestre
                        End If
                    Else
                        mCONCEPTOS_.Item("66").Total = 0
                    End If
                End If
            Else
                mCONCEPTOS_.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Without a captured value, only workers whose TipoTrabajador starts with "SM" are considered.
    ''' Companies "001" and "002" are charged 5% of the daily salary for each unit in the "DNOM"
    ''' total, and company "004" pays a flat 284. Any other company keeps its previous Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1

                Else
                    ' Mid compares the first two characters of the trimmed type, so a
                    ' one-character or empty type never matches "SM".
                    If Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If mTRABAJADOR_.ClaveCompania.Trim = "001" Or mTRABAJADOR_.ClaveCompania.Trim = "002" Then
                            ' Reads the already computed "DNOM" total, so that concept must be
                            ' evaluated first. For example, SueldoDiario 400 and DNOM 15 give 400
                            ' * 0.05 * 15 = 300.
                            .Item("77").Total = mTRABAJADOR_.SueldoDiario * 0.05 * .Item("DNOM").Total
                        End If
                        If mTRABAJADOR_.ClaveCompania.Trim = "004" Then
                            .Item("77").Total = 284
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only, like the other pass-through concepts: without the Capturado flag the existing
    ''' Total is kept rather than zeroed.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Capture-only: no automatic amount is derived for this concept, so it is nonzero only when
    ''' Cap1 was entered or a prior value remains.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Last capture-only concept in this group; Cap1 is copied only when the entry is flagged
    ''' Capturado.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
