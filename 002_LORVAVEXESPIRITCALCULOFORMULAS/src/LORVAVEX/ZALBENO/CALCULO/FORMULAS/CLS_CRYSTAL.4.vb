' Computes payroll deduction concepts for one worker in one period by writing the Total of entries
' in the concept collection, keyed by concept code. Each method reads the captured amounts Cap1 to
' Cap3 and the Capturado flag, worker fields such as company, branch, category and daily wage,
' period flags such as month or bimester end, and global parameters from gPARAMS02. Some formulas
' read the Totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must already be
' computed when these methods run. Month and bimester top-ups read accumulations from the annual
' collection. Every method catches its own exceptions, shows them in a message box and returns
' normally.
Option Strict Off
Option Explicit On


Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.CALCULO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL : Implements I_FORMULARIO

#Region "Funciones de Descuentos"

    ''' <summary>
    ''' Sets Total to the first nonzero of Cap1, Cap2 and Cap3, checked in that order; for example
    ''' Cap1 = 0 and Cap2 = 150 give 150 even if Cap3 is set. When all three are zero Total is not
    ''' touched, so it keeps any value it held before.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
            ' The exception is swallowed after the message, so the caller gets no signal that
            ' concept 56A was not computed.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same first-nonzero rule as d_56A_AJUSTE_INFONAVIT_ to concept 56C; the annual,
    ''' balance and overtime collections are accepted but not read.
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
    ''' Picks the 58 amount by a chain of cases: a captured Cap1 wins, then a flat configured
    ''' amount, then per-company formulas for category S workers. Total is never reset at the start,
    ''' so a worker matching no case keeps whatever 58 held before.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            ' Read only for the company 012 case below, where the amount is half
                            ' of this value.
                            Dim mSALARIO_MINIMO_ZONA As Double = gPARAMS02.SalarioMinimoZona

                            ' Capturado alone decides here; a captured Cap1 of 0 still gives Total
                            ' 0 and skips all automatic rules.
                            If mCONCEPTOS.Item("58").Capturado Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                                (mTRABAJADOR.ClaveCompania.Trim() <> "001" And mTRABAJADOR.ClaveCompania.Trim() <> "002" And _
                                 mTRABAJADOR.ClaveCompania.Trim() <> "003" And mTRABAJADOR.ClaveCompania.Trim() <> "004" And _
                                 mTRABAJADOR.ClaveCompania.Trim() <> "006" And mTRABAJADOR.ClaveCompania.Trim() <> "012") _
                                 Or (mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() <> "005") Then
                                ' Because And binds tighter than Or, the condition above is
                                ' (category S, nonzero CuotaSindicalMonto and a company outside
                                ' 001, 002, 003, 004, 006 and 012) Or (company 005 with a branch
                                ' other than 005); the second group alone grants the flat amount.
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                                ' Mid with 1, 2 compares only the first two characters of the
                                ' trimmed worker type, so any type starting with SM is skipped
                                ' here.
                                If mTRABAJADOR.ClaveCompania.Trim() = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                                    ' Three percent of the daily wage per DNOM unit; for example
                                    ' SueldoDiario 200 and a DNOM Total of 15 give 200 × 0.03 × 15
                                    ' = 90.
                                    mCONCEPTOS.Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total 'CAMBIAMOS DESCUENTO SINDICAL LIMPIAS 250903
                                End If

                                ' Same as company 001 but at two percent: 200 × 0.02 × 15 = 60.
                                If mTRABAJADOR.ClaveCompania.Trim() = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                                    mCONCEPTOS.Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total 'CAMBIAMOS DESCUENTO SINDICAL LIMPIAS 250903
                                End If

                                If mTRABAJADOR.ClaveCompania.Trim() = "003" Then
                                    ' Here the base adds DVAC and DPEND to DNOM, so a wage of 200
                                    ' with units 10, 3 and 2 gives 200 × 0.03 × 15 = 90.
                                    mCONCEPTOS.Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                                    'Posiciones de Acopio de.. 10 Abr 06
                                End If
                                ' Company 004 checks the whole type against SMA, unlike the
                                ' two-character test used for 001 and 002, and charges the flat
                                ' amount in a period flagged as month start.
                                If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mPERIODO.IsMesInicio Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                                ' At month end the flat amount is charged only if the annual
                                ' collection shows nothing accumulated for 58 in the month.
                                If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If

                                ' Company 005, branch 005 is charged the flat amount only in
                                ' month-end periods.
                                If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If

                                ' Two percent of the daily wage times DNOM, with no worker type
                                ' test, unlike company 002.
                                If mTRABAJADOR.ClaveCompania.Trim() = "006" Then
                                    mCONCEPTOS.Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total
                                End If

                                If mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                                    ' For example a SalarioMinimoZona of 250 gives 125.
                                    mCONCEPTOS.Item("58").Total = mSALARIO_MINIMO_ZONA / 2
                                End If
                            End If

                        End With


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58A applies only to category S workers of companies 009 or 012; a captured Cap1
    ''' overrides, otherwise a fixed 34.5 is charged and the month-end period tops the month up to
    ''' 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim() = "009" Or .ClaveCompania.Trim() = "012" Then
                                If .CategoriaFactor.Trim() = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        ' Month-end top-up: with 34.5 already accumulated this
                                        ' month the charge is 69 − 34.5 = 34.5; with nothing
                                        ' accumulated it is the full 69.
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                        'Modificacion 16061020 - Se agrega el cargo de la segunda quincena de $34.50
                                    Else
                                        ' Reached whenever neither the captured case nor the
                                        ' month-end top-up applies, charging the fixed 34.5.
                                        mCONCEPTOS.Item("58A").Total = 34.5
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same pattern as d_58A_SEGURO_VIDA_CROC_ for concept 58B, with a monthly target
    ''' of 5 and a per-period charge of 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            'Modificacion 16061020 - Se agrega el cargo del sindical de $5.00
                            If .ClaveCompania.Trim() = "009" Or .ClaveCompania.Trim() = "012" Then
                                If .CategoriaFactor.Trim() = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        ' For example 2.5 accumulated earlier in the month gives 5
                                        ' − 2.5 = 2.5 at month end; nothing accumulated gives 5.
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                        'Modificacion 16061020 - Se agrega el cargo de la segunda quincena de $2.50
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 59 from capture when present, otherwise from the Totals of concepts 40 and 41,
    ''' which must be computed before this runs.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mSALARIO_MINIMO_DF As Double = gPARAMS02.SalarioMinimoDf
                        Dim mSALARIO_MINIMO_DF_X_2_x_PT2 As Double = mSALARIO_MINIMO_DF * 2 * 1.2

                        ' Reset first so that a non-captured worker who matches neither automatic
                        ' rule ends with 0 rather than a stale value.
                        mCONCEPTOS.Item("59").Total = 0
                        If mCONCEPTOS.Item("59").Capturado Then
                            ' Cap1 is taken as an amount; only when it is zero is Cap2 used, as a
                            ' count multiplied by gPARAMS02.Alimentos.
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                'Parametro40
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                                ' For example Cap2 = 10 and Alimentos = 25 give 250.
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' Category C workers get 40 + 41; for example 120 and 30 give 150.
                            If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                            End If
                            ' Company 009 gets the same sum whatever its category, and a category
                            ' C worker of 009 gets it once, since the line assigns rather than
                            ' adds.
                            If mTRABAJADOR.ClaveCompania.Trim() = "009" Then
                                'Parámetro 40 modificaciones CROC
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 60A is the captured Cap1, or else the gPARAMS02.SeguroVidaSindicato amount for
    ''' category S workers of company 005, branch 005; anyone else ends with 0.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset so that workers outside the automatic case never keep an earlier
                    ' value.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim() = "S" Then
                            If .ClaveCompania.Trim() = "005" And .ClaveSucursal.Trim() = "005" Then
                                mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike most methods here there is no Capturado test: Total is always SueldoDiario times Cap1
    ''' plus Cap2, so Cap1 acts as a number of days and Cap2 as a fixed amount.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SP:mTRABAJADOR,mPERIODO,mCONCEPTOS


        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' For example a wage of 300, Cap1 = 2 and Cap2 = 100 give 300 × 2 + 100 = 700;
                    ' with both captures at zero the result is 0.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 in that order, and leaves Total unchanged
    ''' when all are zero. A negative capture counts as nonzero and is taken as it stands.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 wins; otherwise only category S workers of company 001 whose type is not
    ''' exactly SMA get the fixed 5, and everyone else keeps the previous Total.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    ElseIf .CategoriaFactor.Trim() = "S" And _
                        .ClaveCompania.Trim() = "001" And _
                        .TipoTrabajador.Trim() <> "SMA" Then
                        mCONCEPTOS.Item("65A").Total = 5
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function


#End Region


#Region "  NUEVOS CONCEPTOS "

    ''' <summary>
    ''' Copies Cap1 into Total only when captured; otherwise Total is left as it was. The same
    ''' pattern repeats for 65C, 65F, 67, 68, 68A, 69, 70, 71D, 72, 73, 74 and 75 below.
    ''' </summary>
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
    ''' Concept 66 depends on the Total of concept 56, which must be computed first; when 56 is
    ''' zero, 66 is forced to 0 whatever was captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            If mCONCEPTOS.Item("56").Total <> 0 Then 'Ya que le spn ambos descuentos de Infonavit juntos
                                ' When captured, the first nonzero capture wins; if all are zero
                                ' the final branch assigns Cap1, which is then 0.
                                If mCONCEPTOS.Item("66").Capturado Then
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else '-> Captura el monto en la frecuencia (S) desc
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    ' PTU y Aguinaldo = 0
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        ' Without capture the bimester target is
                                        ' gPARAMS02.PolizaSeguroInfonavit; once the annual
                                        ' collection shows that much accumulated for the bimester,
                                        ' 66 is 0.
                                        If mPERIODO.IsBimestreFin Then
                                            ' The closing period charges the remainder, so any
                                            ' shortfall from earlier periods is made up; with a
                                            ' policy of 120 and 90 accumulated it charges 30.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        Else
                                            ' Spreads the policy evenly over the periods of the
                                            ' bimester; for example a policy of 120 and
                                            ' PeriodosBimestre 4 give 30 per period.
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        mCONCEPTOS.Item("66").Total = 0
                                    End If
                                End If
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If
                        End With
                    End With
                End With
            End With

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

    ''' <summary>
    ''' Total depends only on the capture of 69; the worker and period arguments are accepted but
    ''' not read.
    ''' </summary>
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

    ''' <summary>
    ''' Total depends only on the capture of 75; nothing is computed from the worker or the period.
    ''' </summary>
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

#End Region

End Class
End Namespace
