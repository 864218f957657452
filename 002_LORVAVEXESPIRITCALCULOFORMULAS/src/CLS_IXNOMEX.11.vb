' Computes deduction-type payroll concepts for one worker and one period by writing results into
' the shared keyed collection of concepts passed to every method, so the collection itself carries
' the results. Most methods copy the first captured amount into the concept's total, while a few
' derive it from the worker's daily salary, company key or type, from period fields, from annual
' accumulations, or from a lookup on CLS_CONCEPTO. Several methods read totals that must already
' be set in the same collection ("56", "DNOM", "TOTA", "CHEQ", "DEDU"), so they depend on the
' order in which the caller runs them. Concepts "69", "73" and "77" are each written by two
' different methods, so whichever runs later decides the final total. Each method traps any
' exception and shows it in a message box prefixed with the method name; assignments made before
' the failure stay in the collection.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO

#Region "C A L C U L O S"

    ''' <summary>
    ''' Sets the total of concept "66" from the annual accumulation in mANUALES, the global policy
    ''' amount in gPARAMS02 and the period's bimonthly position. Concept "56" acts as a gate: when
    ''' its total is zero, nothing is charged. The method returns no value, and its only output is
    ''' the total written to the collection.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCOL_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIO As CLS_PERIODO = mPERIODO
            ' Concept "56" must already be computed in this collection before this runs, or its
            ' total will not reflect the current period.
            If mCOL_CONCEPTOS.Item("56").Total <> 0 Then
                ' A captured entry overrides the bimonthly spreading below entirely.
                If mCOL_CONCEPTOS.Item("66").Capturado Then
                    ' The first nonzero captured field wins, so with Cap1 = 0, Cap2 = 120 and Cap3
                    ' = 90 the total becomes 120.
                    If mCOL_CONCEPTOS.Item("66").Cap1 <> 0 Then
                        mCOL_CONCEPTOS.Item("66").Total = mCOL_CONCEPTOS.Item("66").Cap1
                    ElseIf mCOL_CONCEPTOS.Item("66").Cap2 <> 0 Then
                        mCOL_CONCEPTOS.Item("66").Total = mCOL_CONCEPTOS.Item("66").Cap2
                    ElseIf mCOL_CONCEPTOS.Item("66").Cap3 <> 0 Then
                        mCOL_CONCEPTOS.Item("66").Total = mCOL_CONCEPTOS.Item("66").Cap3
                    Else
                        ' Reached only when Cap1, Cap2 and Cap3 are all zero, so the total is set
                        ' to zero.
                        mCOL_CONCEPTOS.Item("66").Total = mCOL_CONCEPTOS.Item("66").Cap1
                    End If
                Else
                    'Seguro Vivienda
                    If mCOL_ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' In the closing period of the bimester, the remainder still owed is
                        ' charged, so rounding from the per-period splits cannot leave the policy
                        ' under- or over-collected; e.g. a policy of 100 with 75 accumulated
                        ' charges 25.
                        If mPERIO.IsBimestreFin Then
                            mCOL_CONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mCOL_ANUALES.Item("66").AcumuladoBimestral
                        Else
                            ' In the other periods, the policy is spread evenly; e.g. 100 over 4
                            ' periods charges 25 each.
                            mCOL_CONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIO.PeriodosBimestre
                        End If
                    Else
                        ' The accumulated amount already reached the policy, so nothing more is
                        ' charged this bimester.
                        mCOL_CONCEPTOS.Item("66").Total = 0
                    End If
                End If
            Else
                ' Clears the total explicitly so that no earlier value survives when "56" is zero.
                mCOL_CONCEPTOS.Item("66").Total = 0
            End If

        Catch ex As Exception
            ' The message names the method so the failing concept can be found; the totals written
            ' before the exception are kept.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the pattern shared by most methods below: when the concept was captured, its total
    ''' becomes Cap1. Otherwise the total is left untouched, keeping whatever value it already had
    ''' in the collection rather than being reset to zero.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Cap2 and Cap3 are ignored here, unlike in concept "66".
            If mCOL_CONCEPTOS.Item("67").Capturado Then
                mCOL_CONCEPTOS.Item("67").Total = mCOL_CONCEPTOS.Item("67").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("68").Capturado Then
                mCOL_CONCEPTOS.Item("68").Total = mCOL_CONCEPTOS.Item("68").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("68A").Capturado Then
                mCOL_CONCEPTOS.Item("68A").Total = mCOL_CONCEPTOS.Item("68A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes the same concept "69" as d_69_NotasConsumo_, with identical logic, so running both
    ''' gives the same result.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("69").Capturado Then
                mCOL_CONCEPTOS.Item("69").Total = mCOL_CONCEPTOS.Item("69").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("70").Capturado Then
                mCOL_CONCEPTOS.Item("70").Total = mCOL_CONCEPTOS.Item("70").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("71D").Capturado Then
                mCOL_CONCEPTOS.Item("71D").Total = mCOL_CONCEPTOS.Item("71D").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("72").Capturado Then
                mCOL_CONCEPTOS.Item("72").Total = mCOL_CONCEPTOS.Item("72").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes concept "73", which d_73_CuotaEMME_ also writes with the same capture-copy logic.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("73").Capturado Then
                mCOL_CONCEPTOS.Item("73").Total = mCOL_CONCEPTOS.Item("73").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("74").Capturado Then
                mCOL_CONCEPTOS.Item("74").Total = mCOL_CONCEPTOS.Item("74").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("75").Capturado Then
                mCOL_CONCEPTOS.Item("75").Total = mCOL_CONCEPTOS.Item("75").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Shares concept "77" with d_77_HrsNoLaboradas_, whose rules differ, so the total left in the
    ''' collection depends on which of the two runs last. A captured amount takes precedence over
    ''' the automatic calculation.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            If mCOL_CONCEPTOS.Item("77").Capturado Then
                mCOL_CONCEPTOS.Item("77").Total = mCOL_CONCEPTOS.Item("77").Cap1
            ElseIf Mid(mTRABA.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                ' Both comparisons are always evaluated because Or does not short-circuit; this is
                ' harmless here since both only read the trimmed key.
                If mTRABA.ClaveCompania.Trim() = "001" Or mTRABA.ClaveCompania.Trim() = "002" Then
                    ' Charges 5% of the daily salary for each day held in "DNOM", which must
                    ' already be computed; e.g. a daily salary of 400 and 7 days gives 400 × 0.05
                    ' × 7 = 140.
                    mCOL_CONCEPTOS.Item("77").Total = (mTRABA.SueldoDiario * 0.05) * mCOL_CONCEPTOS.Item("DNOM").Total
                End If

                ' Company "004" gets a fixed amount per period regardless of salary or days.
                If mTRABA.ClaveCompania.Trim() = "004" Then
                    ' Workers of type "SM" in any other company, and workers of any other type,
                    ' leave the total unchanged.
                    mCOL_CONCEPTOS.Item("77").Total = 284
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("78").Capturado Then
                mCOL_CONCEPTOS.Item("78").Total = mCOL_CONCEPTOS.Item("78").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("78A").Capturado Then
                mCOL_CONCEPTOS.Item("78A").Total = mCOL_CONCEPTOS.Item("78A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("79").Capturado Then
                mCOL_CONCEPTOS.Item("79").Total = mCOL_CONCEPTOS.Item("79").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("80").Capturado Then
                mCOL_CONCEPTOS.Item("80").Total = mCOL_CONCEPTOS.Item("80").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try

    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("81").Capturado Then
                mCOL_CONCEPTOS.Item("81").Total = mCOL_CONCEPTOS.Item("81").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("82").Capturado Then
                mCOL_CONCEPTOS.Item("82").Total = mCOL_CONCEPTOS.Item("82").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("83").Capturado Then
                mCOL_CONCEPTOS.Item("83").Total = mCOL_CONCEPTOS.Item("83").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("84").Capturado Then
                mCOL_CONCEPTOS.Item("84").Total = mCOL_CONCEPTOS.Item("84").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("84A").Capturado Then
                mCOL_CONCEPTOS.Item("84A").Total = mCOL_CONCEPTOS.Item("84A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Performs exactly the same computation on concept "69" as d_69_DESCUENTO_TIENDA_.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("69").Capturado Then
                mCOL_CONCEPTOS.Item("69").Total = mCOL_CONCEPTOS.Item("69").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Performs exactly the same computation on concept "73" as d_73_CUOTA_REPOSICION_EQ_.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("73").Capturado Then
                mCOL_CONCEPTOS.Item("73").Total = mCOL_CONCEPTOS.Item("73").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Treats concept "77" as a charge for unworked hours, while d_77_CUOTA_SINDICAL_MUSICOS_ uses
    ''' it as a union fee; both write the same total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            ' Unlike the capture-copy methods, this one resets the total first, so an uncaptured
            ' or all-zero capture always ends at zero.
            mCOL_CONCEPTOS.Item("77").Total = 0
            If mCOL_CONCEPTOS.Item("77").Capturado Then
                If mCOL_CONCEPTOS.Item("77").Cap1 <> 0 Then
                    ' Cap1 is read as hours, priced at one eighth of the daily salary; e.g. with a
                    ' salary of 400 and 3 hours, the total is 400 / 8 × 3 = 150.
                    mCOL_CONCEPTOS.Item("77").Total = mTRABA.SueldoDiario / 8 * mCOL_CONCEPTOS.Item("77").Cap1
                End If

                ' Checked after Cap1, so a nonzero Cap2 is taken as a direct amount that replaces
                ' the hourly calculation; Cap1 = 3 and Cap2 = 200 give 200.
                If mCOL_CONCEPTOS.Item("77").Cap2 <> 0 Then
                    mCOL_CONCEPTOS.Item("77").Total = mCOL_CONCEPTOS.Item("77").Cap2
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("85").Capturado Then
                mCOL_CONCEPTOS.Item("85").Total = mCOL_CONCEPTOS.Item("85").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("86").Capturado Then
                mCOL_CONCEPTOS.Item("86").Total = mCOL_CONCEPTOS.Item("86").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("87").Capturado Then
                mCOL_CONCEPTOS.Item("87").Total = mCOL_CONCEPTOS.Item("87").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("90").Capturado Then
                mCOL_CONCEPTOS.Item("90").Total = mCOL_CONCEPTOS.Item("90").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies concept "91" by the same capture rule; its error message carries the d_90 prefix.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS.Item("91").Capturado Then
                mCOL_CONCEPTOS.Item("91").Total = mCOL_CONCEPTOS.Item("91").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the other methods, this one does not depend on Capturado: it always overwrites both
    ''' Cap1 and Total of concept "99".
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIO As CLS_PERIODO = mPERIODO
            Dim ua As Double
            ' The amount is looked up using the trimmed worker key together with the period's
            ' current sequence and key, so it depends on the period state held at call time.
            mCOL_CONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABA.Clave.Trim, _
                                                                       mPERIO.SecuenciaActual, _
                                                                       mPERIO.Clave)
            ' Total mirrors the fetched Cap1, so later readers of either field see the same value.
            mCOL_CONCEPTOS.Item("99").Total = mCOL_CONCEPTOS.Item("99").Cap1

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

    'Ajuste

    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Makes the net pay a whole number by moving the fractional part, plus the fraction
        ' carried from the worker's previous adjustment, into concept "AJUS" and adding it to the
        ' deductions in "DEDU". Cash-paid workers adjust "TOTA", and all others adjust "CHEQ".
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim concepto As CLS_CONCEPTO
            Dim mTOTAL As Integer
            'Se eliminan los decimales cuando el trabajador es efectivo
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                ' Truncation goes toward zero, so 1234.75 + 0.10 gives 1234, and a negative -10.30
                ' gives -10. CInt throws when the sum is outside the Integer range; the catch then
                ' leaves "TOTA" unchanged.
                mTOTAL = CInt(Decimal.Truncate(mCOL_CONCEPTOS.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                ' Must be computed before "TOTA" is overwritten on the next line, since it reads
                ' the untruncated total; with the example above, AJUS = 1234.85 − 1234 = 0.85.
                mCOL_CONCEPTOS.Item("AJUS").Total = mCOL_CONCEPTOS.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - mTOTAL
                ' From here on, "TOTA" holds only the integer part; the removed fraction lives in
                ' "AJUS".
                mCOL_CONCEPTOS.Item("TOTA").Total = mTOTAL

                concepto = mCOL_CONCEPTOS.Item("DEDU")
                ' Adds the fraction to the deductions so that deductions and the now-whole net
                ' still account for the same amounts; "DEDU" must already hold the period's
                ' deductions.
                concepto.Total = concepto.Total + mCOL_CONCEPTOS.Item("AJUS").Total
            Else
                ' Non-cash workers get the same truncation, applied to the "CHEQ" concept instead
                ' of "TOTA"; e.g. 2500.40 with a carried -0.15 gives CHEQ = 2500 and AJUS = 0.25.
                mTOTAL = CInt(Decimal.Truncate(mCOL_CONCEPTOS.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                mCOL_CONCEPTOS.Item("AJUS").Total = mCOL_CONCEPTOS.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - mTOTAL
                mCOL_CONCEPTOS.Item("CHEQ").Total = mTOTAL

                concepto = mCOL_CONCEPTOS.Item("DEDU")
                concepto.Total = concepto.Total + mCOL_CONCEPTOS.Item("AJUS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rounds the cash net pay in "TOTA" to the nearest whole unit, records the difference in
    ''' "REDO" and adds it to "DEDU". Workers not paid in cash leave every concept untouched,
    ''' including any earlier "REDO" value. If "TOTA" is already whole, for example after
    ''' d_AJUS_AJUSTES_ has run, the difference is zero.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTOTAL_REDONDEO As Double
            Dim mTOTAL_ENTERO As Double
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                ' Math.Round with 0 digits uses round-half-to-even, so 1234.5 becomes 1234 while
                ' 1235.5 becomes 1236; other fractions go to the nearest integer.
                mTOTAL_ENTERO = Math.Round(mCOL_CONCEPTOS.Item("TOTA").Total, 0)
                ' The difference is negative when rounding up; e.g. 1234.60 rounds to 1235, giving
                ' -0.40.
                mTOTAL_REDONDEO = mCOL_CONCEPTOS.Item("TOTA").Total - mTOTAL_ENTERO
                ' Rounding to two decimals removes the floating-point residue left by the
                ' subtraction, so "REDO" keeps a clean value such as -0.40.
                mTOTAL_REDONDEO = Math.Round(mTOTAL_REDONDEO, 2)
                mCOL_CONCEPTOS.Item("REDO").Total = mTOTAL_REDONDEO
                ' "TOTA" is replaced only after "REDO" has been computed from its original value.
                mCOL_CONCEPTOS.Item("TOTA").Total = mTOTAL_ENTERO
                With mCOL_CONCEPTOS.Item("DEDU")
                    ' Adding a negative "REDO" lowers the deductions, which matches the net pay
                    ' having been rounded up.
                    .Total = .Total + mCOL_CONCEPTOS.Item("REDO").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
