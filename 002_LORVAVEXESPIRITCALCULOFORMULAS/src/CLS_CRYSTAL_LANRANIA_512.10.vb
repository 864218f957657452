' Payroll concept formulas for one worker and one period: each function looks up a concept in the
' collection by its string key (such as "66", "71D" or "REDO") and writes the computed amount into
' that item's Total, so results travel through the shared collection rather than through the
' Object return value. Most functions copy the captured value Cap1 into Total when the item is
' marked Capturado, and otherwise leave Total as it was. A few derive amounts from the worker's
' daily salary, global parameters in gPARAMS02, annual accumulations, the global absence table
' gdtFALTAS or a lookup on CLS_CONCEPTO. Several formulas read totals of other concepts (56, DNOM,
' TOTA, DEDU), so those must already be computed in the same run. Concepts 69, 73 and 77 are each
' written by two functions here, so whichever the caller runs last decides the stored Total, and
' every error is caught and shown in a message box prefixed with the function name.
Imports MinetraLogic
Imports MinetraCore
Imports System.Data
Imports System.Data.OleDb
Imports MinetraCore.CLS_CONSULTAS
Imports MinetraCore.CLS_TRABAJADORES
Imports MinetraCore.CLS_UTILERIAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Imports System.Windows.Forms
Imports Procnasa.CLS_PROCNASA
Imports Procnasa.CLS_PROCNASA_EVENTOS
Imports System.Threading.Thread
Imports Microsoft.VisualBasic

Imports LORVAVEX.ESPIRIT.CALCULO.util.enumServicio


Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds concept 66 from three sources in order of precedence: zero when concept 56 is zero, a
    ''' captured amount when 66 is Capturado, and otherwise a per-period share of
    ''' gPARAMS02.PolizaSeguroInfonavit limited by what mANUALES has already accumulated this
    ''' bimester. Inside the innermost With, the dot refers to mCONCEPTOS, which is why the annual
    ''' collection is always named explicitly.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' Concept 56 acts as the switch: a zero total there forces 66 to zero,
                            ' so 56 has to be calculated earlier in the same run for anything to
                            ' be charged.
                            If .Item("56").Total <> 0 Then
                                ' A captured 66 uses the first non-zero of Cap1, Cap2 and Cap3;
                                ' when all three are zero the final Else assigns Cap1, which is
                                ' zero, so the total ends at zero.
                                If .Item("66").Capturado Then
                                    If .Item("66").Cap1 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap1
                                    ElseIf .Item("66").Cap2 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap2
                                    ElseIf .Item("66").Cap3 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap3
                                    Else
                                        .Item("66").Total = .Item("66").Cap1
                                    End If

                                Else
                                    ' Example with a policy amount of 100, an accumulation of 60
                                    ' so far this bimester and 4 periods per bimester: a
                                    ' mid-bimester period charges 100 / 4 = 25, while the closing
                                    ' period charges 100 - 60 = 40. Once the accumulation reaches
                                    ' or exceeds the policy amount, nothing more is charged.
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        If mPERIODO.IsBimestreFin Then
                                            ' Charging only the remainder at bimester end makes
                                            ' the bimester's sum land exactly on the policy
                                            ' amount, absorbing any periods that were skipped or
                                            ' charged differently earlier.
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        Else
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        .Item("66").Total = 0
                                    End If

                                End If
                            Else
                                .Item("66").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch Exc As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + Exc.Message())

        End Try

    End Function


    ''' <summary>
    ''' Captured-only formula: when concept 67 is marked Capturado its Cap1 becomes the Total; when
    ''' it is not, Total keeps whatever value the collection already held. The worker and period
    ''' parameters are not read.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_67_HABITACION_ : " + Exc.Message())
        End Try

    End Function


    ''' <summary>
    ''' Same captured-only rule applied to concept 68: Cap1 is copied to Total, and an uncaptured
    ''' item keeps its current Total.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " + Exc.Message())
        End Try

    End Function


    ''' <summary>
    ''' Uses the key "68A", a separate item from "68", with the same copy of Cap1 when captured.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " + Exc.Message())
        End Try

    End Function

    ''' <summary>
    ''' Concept 69 is also written by d_69_NotasConsumo_ with the identical rule, so either function
    ''' produces the same Total for the same input.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " + Exc.Message())
        End Try

    End Function


    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " + Exc.Message())
        End Try

    End Function

    ''' <summary>
    ''' Captured-only copy for key "71D"; Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '' SQ 37
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " + Exc.Message())
        End Try

    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " + Exc.Message())
        End Try

    End Function

    ''' <summary>
    ''' Same key "73" as d_73_CuotaEMME_ with the same Cap1 copy, so the two have the same effect.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " + Exc.Message())
        End Try

    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " + Exc.Message())

        End Try

    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " + Exc.Message())
        End Try

    End Function


    ''' <summary>
    ''' Concept 77 takes Cap1 when captured; otherwise it is derived only for workers whose trimmed
    ''' TipoTrabajador starts with "SM", with the amount depending on the trimmed ClaveCompania.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Within this block the dot refers to the worker, which is why every concept
                ' access spells out mCONCEPTOS.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid(..., 1, 2) takes the first two characters; a string shorter than two
                        ' characters yields what it has instead of failing.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Five percent of the daily salary for each unit in the DNOM
                                ' total, e.g. SueldoDiario 400 and DNOM 7 give 400 * 0.05 * 7 =
                                ' 140; DNOM must be computed before this runs.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            ' Company "004" gets a flat 284 regardless of salary or days; an SM
                            ' worker in any other company, or a non-SM worker, leaves Total
                            ' unchanged.
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With

        Catch Exc As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " + Exc.Message())
        End Try

    End Function

    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " + Exc.Message())
        End Try

    End Function

    ''' <summary>
    ''' Captured-only copy for key "78A", independent of concept 78.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'SQ-18
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " + Exc.Message())
        End Try

    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " + Exc.Message())
        End Try

    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " + Exc.Message())
        End Try

    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " + Exc.Message())
        End Try

    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " + Exc.Message())
        End Try

    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " + Exc.Message())
        End Try

    End Function

    ''' <summary>
    ''' Copies Cap1 of concept 84 when captured; the similar "84A" item is handled separately below.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " + Exc.Message())
        End Try
    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " + Exc.Message())
        End Try

    End Function

    ''' <summary>
    ''' Second formula for key "69"; d_69_DESCUENTO_TIENDA_ applies the same rule to the same item.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + Exc.Message())
        End Try
    End Function
    ''' <summary>
    ''' Second formula for key "73", applying the same captured copy as d_73_CUOTA_REPOSICION_EQ_.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + Exc.Message())
        End Try
    End Function
    ''' <summary>
    ''' Also writes concept 77, but unlike d_77_CUOTA_SINDICAL_MUSICOS_ it first resets Total to
    ''' zero, so an uncaptured item ends at zero instead of keeping an earlier value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If (mCONCEPTOS.Item("77").Cap1 <> 0) Then
                            ' Cap1 is read as a number of hours valued at one eighth of the daily
                            ' salary, e.g. SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A non-zero Cap2 is taken as a direct amount and, being assigned
                        ' afterwards, overrides the hour-based value when both are filled.
                        If (mCONCEPTOS.Item("77").Cap2 <> 0) Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If

                End With
            End With

        Catch Exc As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " + Exc.Message())
        End Try

    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + Exc.Message())
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + Exc.Message())
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " + Exc.Message())
        End Try
    End Function
    ''' <summary>
    ''' Concepts 90 and 91 share a descriptive name but are separate keys, each copying its own
    ''' Cap1.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + Exc.Message())
        End Try
    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " + Exc.Message())
        End Try
    End Function


    ''' <summary>
    ''' Concept 99 is loaded from CLS_CONCEPTO.GetSobreGiro using the trimmed worker key, the
    ''' period's current sequence and the period key. The result is stored in both Cap1 and Total,
    ''' so a value captured in Cap1 is replaced and Capturado is not consulted.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mPERIODO2 As CLS_PERIODO
        Dim TmpTotal As Double

        Try


            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR2 = mTRABAJADOR
            mPERIODO2 = mPERIODO

            mCONCEPTO.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR2.Clave.Trim, mPERIODO2.SecuenciaActual, mPERIODO2.Clave)
            mCONCEPTO.Item("99").Total = mCONCEPTO.Item("99").Cap1

        Catch Exc As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + Exc.Message())
        End Try


    End Function


    ''' <summary>
    ''' Applies only to workers whose trimmed TipoPago equals "EFECTIVO" in any letter case: the net
    ''' total TOTA is rounded to whole units, the cents difference is stored in REDO and added to
    ''' the deductions DEDU. It must run after TOTA and DEDU are final, because it adjusts both
    ''' directly rather than recomputing one from the other.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    Dim Efectivo As Double

                    ' Math.Round with no rounding mode rounds halves to the even neighbour, so
                    ' 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    Efectivo = Math.Round(.Item("TOTA").Total, 0)

                    Dim CheqRedondeo As Double
                    ' Example: TOTA 1234.56 gives Efectivo 1235 and REDO -0.44, lowering DEDU by
                    ' 0.44; TOTA 1234.40 gives 1234 and REDO 0.40, raising DEDU by 0.40. Rounding
                    ' to two decimals strips the binary noise left by the subtraction.
                    CheqRedondeo = .Item("TOTA").Total - Efectivo
                    CheqRedondeo = Math.Round(CheqRedondeo, 2)

                    .Item("REDO").Total = CheqRedondeo
                    ' After this TOTA is a whole number, so a repeated call computes REDO as zero
                    ' and adds nothing more to DEDU.
                    .Item("TOTA").Total = Efectivo
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch Exc As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + Exc.Message())
        End Try

    End Function
    ''' <summary>
    ''' Days for concept DAGU come only from capture; with no capture Total keeps its existing
    ''' value.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1
                        End If


                    End With
                End With
            End With
        Catch Exc As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + Exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule for the DPTU days.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then
                            .Item("DPTU").Total = .Item("DPTU").Cap1
                        End If
                    End With
                End With
            End With
        Catch Exc As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + Exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts unjustified absences into DIASF. A captured value wins; otherwise counting happens
    ''' only when gPARAMS02.PagoVigencia is "NO", and in any other case Total is left untouched.
    ''' Being Overridable, this rule can be replaced in a derived class.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim nDias As Integer = 0
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCondFaltas As String
                                Dim mDatos() As DataRow
                                Dim FhaInicial As Date
                                Dim FhaFinal As Date

                                ' TipoCorteAusentismo "A" takes the window from the period's cut
                                ' dates; any other value uses the period's own start and end
                                ' dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FhaInicial = .FechaCorteInicial
                                    FhaFinal = .FechaCorteFinal
                                Else
                                    FhaInicial = .FechaInicial
                                    FhaFinal = .FechaFinal
                                End If
                                ' A last movement falling inside the window moves its start to
                                ' that date, e.g. a window from the 1st to the 15th with a last
                                ' movement on the 10th counts absences from the 10th to the 15th
                                ' inclusive.
                                If mTRABAJADOR.FechaUltimoMov >= FhaInicial And mTRABAJADOR.FechaUltimoMov <= FhaFinal Then
                                    FhaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Single quotes in the worker key are doubled so the DataTable
                                ' filter expression stays well formed; only rows of tipo 'F' for
                                ' that worker within the two dates are matched.
                                mCondFaltas = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                        "(fha194>='" & Format(FhaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FhaFinal, "dd/MM/yyyy") & "') and " &
                                        "(tipo ='F')"
                                mDatos = gdtFALTAS.Select(mCondFaltas)
                                ' Each matching row in the global gdtFALTAS table counts as one
                                ' day, so two rows for the same date are counted as two days.
                                nDias = mDatos.Length
                                ' Payroll type "1" is capped at 6 days: 8 matching rows give 6,
                                ' while the same 8 rows for any other payroll type give 8.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And nDias > 6 Then
                                    nDias = 6
                                End If
                                ' Both Cap1 and Total receive the count, so later formulas reading
                                ' either field see the same number.
                                mCONCEPTOS.Item("DIASF").Cap1 = nDias
                                mCONCEPTOS.Item("DIASF").Total = nDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch Exc As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + Exc.Message)
        End Try
    End Function


End Class
