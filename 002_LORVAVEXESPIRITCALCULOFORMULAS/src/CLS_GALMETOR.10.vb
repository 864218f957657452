' Computes payroll deduction and adjustment concepts for one worker and period by reading and
' writing entries of the shared concept collection, keyed by concept code strings such as "67" or
' "TOTA". Most methods copy a captured amount (Cap1) into Total. A few derive Total from the
' worker's daily salary, company, pay type, an overdraft lookup or a count of absence rows. The
' rounding and adjustment methods rewrite the net pay concept (TOTA or CHEQ) and add the
' difference into DEDU, so they rely on those totals already being computed. Every method catches
' its own exceptions, shows them in a message box and returns Nothing, which lets the calculation
' carry on.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_VARS
Imports System.Data.SqlClient


Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 67 from its captured amount. When Capturado is true, Total takes Cap1, so a
    ''' Cap1 of 250 gives a Total of 250. When it is false, Total keeps whatever value the
    ''' collection already held, because nothing resets it here. The worker and period arguments are
    ''' not read.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("67").Capturado Then
                mCONCEPTO.Item("67").Total = mCONCEPTO.Item("67").Cap1
            End If
        Catch ex As Exception
            ' Any exception inside the Try, for example from the Item lookup or from converting
            ' Cap1, is shown to the user and then swallowed. The caller continues with Total
            ' unchanged, and the function still returns Nothing.
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 68 follows the same captured-amount rule: Total mirrors Cap1 only when the amount
    ''' was captured for this worker.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("68").Capturado Then
                mCONCEPTO.Item("68").Total = mCONCEPTO.Item("68").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Key "68A" is a separate entry from "68". The lookup uses the exact string, so this method
    ''' touches only the 68A concept.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("68A").Capturado Then
                mCONCEPTO.Item("68A").Total = mCONCEPTO.Item("68A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the Total of concept 69 from Cap1 when it is captured. d_69_NotasConsumo_ further
    ''' down writes the same key by the same rule, so either method produces the same value.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("69").Capturado Then
                mCONCEPTO.Item("69").Total = mCONCEPTO.Item("69").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 70, Cap1 is copied into Total only for captured entries. An uncaptured entry
    ''' keeps its previous Total.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("70").Capturado Then
                mCONCEPTO.Item("70").Total = mCONCEPTO.Item("70").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "71D" uses the captured-amount rule. The key includes the letter suffix and must
    ''' match the collection key exactly.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("71D").Capturado Then
                mCONCEPTO.Item("71D").Total = mCONCEPTO.Item("71D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The Total of concept 72 is taken from the captured Cap1 value. No salary or period data are
    ''' involved.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("72").Capturado Then
                mCONCEPTO.Item("72").Total = mCONCEPTO.Item("72").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 73 copies Cap1 into Total when captured. d_73_CuotaEMME_ writes the same key by the
    ''' same rule.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("73").Capturado Then
                mCONCEPTO.Item("73").Total = mCONCEPTO.Item("73").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 74 is set by the captured-amount rule, with no computation of its own.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("74").Capturado Then
                mCONCEPTO.Item("74").Total = mCONCEPTO.Item("74").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 75 is set by the captured-amount rule. An uncaptured entry leaves Total as it was.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("75").Capturado Then
                mCONCEPTO.Item("75").Total = mCONCEPTO.Item("75").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 77 has two paths. A captured amount always wins. Otherwise a value is computed only
    ''' for qualifying worker types and companies, and in every other case Total is left untouched.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Try
            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR2 = mTRABAJADOR

            If mCONCEPTO.Item("77").Capturado Then
                mCONCEPTO.Item("77").Total = mCONCEPTO.Item("77").Cap1
            Else
                ' Mid with start 1 and length 2 takes the first two characters of the trimmed
                ' worker type. A shorter string yields only what it has, so only types beginning
                ' with "SM" qualify.
                If Mid(mTRABAJADOR2.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    ' Companies 001 and 002 get 5% of the daily salary times the DNOM total, so
                    ' DNOM must already be computed for the period. Example: SueldoDiario 400 and
                    ' DNOM 15 give 400 * 0.05 = 20, and 20 * 15 = 300.
                    If mTRABAJADOR2.ClaveCompania.Trim = "001" Or mTRABAJADOR2.ClaveCompania.Trim = "002" Then
                        mCONCEPTO.Item("77").Total = (mTRABAJADOR2.SueldoDiario * 0.05) * mCONCEPTO.Item("DNOM").Total
                    End If
                    ' Company 004 gets a flat 284 whatever the salary or number of days. Any other
                    ' company code leaves Total as it was.
                    If mTRABAJADOR2.ClaveCompania.Trim = "004" Then
                        mCONCEPTO.Item("77").Total = 284
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 78 takes its Total from Cap1 when captured.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("78").Capturado Then
                mCONCEPTO.Item("78").Total = mCONCEPTO.Item("78").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "78A" is independent of "78" and follows the same captured-amount rule.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("78A").Capturado Then
                mCONCEPTO.Item("78A").Total = mCONCEPTO.Item("78A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 79 is set from the captured Cap1. Without a capture, the earlier Total stays.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("79").Capturado Then
                mCONCEPTO.Item("79").Total = mCONCEPTO.Item("79").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 80 follows the captured-amount rule.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("80").Capturado Then
                mCONCEPTO.Item("80").Total = mCONCEPTO.Item("80").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 81 follows the captured-amount rule.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("81").Capturado Then
                mCONCEPTO.Item("81").Total = mCONCEPTO.Item("81").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 82 follows the captured-amount rule.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("82").Capturado Then
                mCONCEPTO.Item("82").Total = mCONCEPTO.Item("82").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 83 follows the captured-amount rule, kept separate from concept 82.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("83").Capturado Then
                mCONCEPTO.Item("83").Total = mCONCEPTO.Item("83").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 84 follows the captured-amount rule.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("84").Capturado Then
                mCONCEPTO.Item("84").Total = mCONCEPTO.Item("84").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "84A" is a separate key from "84" and uses the captured-amount rule.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("84A").Capturado Then
                mCONCEPTO.Item("84A").Total = mCONCEPTO.Item("84A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes the same key "69" as d_69_DESCUENTO_TIENDA_ with identical logic. Whichever method
    ''' runs, Total ends as Cap1 when captured.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("69").Capturado Then
                mCONCEPTO.Item("69").Total = mCONCEPTO.Item("69").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same key "73" as d_73_CUOTA_REPOSICION_EQ_, with the same copy of Cap1 into
    ''' Total.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("73").Capturado Then
                mCONCEPTO.Item("73").Total = mCONCEPTO.Item("73").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A second calculation for key "77", distinct from d_77_CUOTA_SINDICAL_MUSICOS_. It turns
    ''' captured hours or a captured amount into Total and starts from zero.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Try
            mCONCEPTO = mCONCEPTOS
            mTRABAJADOR2 = mTRABAJADOR
            ' Total is reset first, so an uncaptured entry, or one with both Cap1 and Cap2 at
            ' zero, ends at 0. This differs from the other method for key 77, which keeps an older
            ' value.
            mCONCEPTO.Item("77").Total = 0

            If mCONCEPTO.Item("77").Capturado Then
                ' Cap1 is treated as hours, each costing one eighth of the daily salary. Example:
                ' SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                If mCONCEPTO.Item("77").Cap1 <> 0 Then
                    mCONCEPTO.Item("77").Total = mTRABAJADOR2.SueldoDiario / 8 * mCONCEPTO.Item("77").Cap1
                End If
                ' A nonzero Cap2 is a direct amount. It overrides the hours result because it is
                ' applied second, so Cap1 3 and Cap2 100 give a Total of 100.
                If mCONCEPTO.Item("77").Cap2 <> 0 Then
                    mCONCEPTO.Item("77").Total = mCONCEPTO.Item("77").Cap2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 85 follows the captured-amount rule.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("85").Capturado Then
                mCONCEPTO.Item("85").Total = mCONCEPTO.Item("85").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 86 follows the captured-amount rule.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("86").Capturado Then
                mCONCEPTO.Item("86").Total = mCONCEPTO.Item("86").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 87 follows the captured-amount rule.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("87").Capturado Then
                mCONCEPTO.Item("87").Total = mCONCEPTO.Item("87").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 90 takes its Total from the captured Cap1.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("90").Capturado Then
                mCONCEPTO.Item("90").Total = mCONCEPTO.Item("90").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 91 uses the same rule as concept 90 but writes its own key "91".
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("91").Capturado Then
                mCONCEPTO.Item("91").Total = mCONCEPTO.Item("91").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim CantidadUA As Double
        Try
            mCONCEPTO = mCONCEPTOS
            With mCONCEPTO
                Dim empleado As CLS_TRABAJADORc = mTRABAJADOR
                Dim nominaActual As CLS_PERIODO = mPERIODO
                ' Cap1 is always overwritten with the amount returned by
                ' CLS_CONCEPTO.GetSobreGiro. The lookup uses the trimmed worker key and the
                ' period's current sequence and key, so the Capturado flag plays no part here.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(empleado.Clave.Trim, nominaActual.SecuenciaActual, nominaActual.Clave)
                ' Total mirrors the fetched Cap1. If the lookup throws, neither Cap1 nor Total is
                ' changed in this run.
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cuts the net pay down to whole units and moves the fractional remainder into AJUS and DEDU.
    ''' The previous period's adjustment is carried in first, so the net pay must be final before
    ''' this runs.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim x_ntotal As Integer
        Try
            mCONCEPTO = mCONCEPTOS
            ' The pay type picks the net concept. Only a trimmed, upper-cased "EFECTIVO" uses
            ' TOTA; every other value, including an empty one, uses CHEQ.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Decimal.Truncate drops the fraction toward zero. Example: TOTA 1234.56 plus
                ' AJUSTE_anterior 0.30 gives 1234.86, truncated to 1234. A negative sum such as
                ' -10.4 becomes -10. A sum outside the Integer range makes CInt throw before
                ' anything is written.
                x_ntotal = CInt(Decimal.Truncate(CDec(mCONCEPTO.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                ' AJUS must be computed from TOTA before TOTA is overwritten on the next line. In
                ' the example, 1234.86 - 1234 = 0.86.
                mCONCEPTO.Item("AJUS").Total = mCONCEPTO.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - x_ntotal
                mCONCEPTO.Item("TOTA").Total = x_ntotal
                ' The remainder is added to the deductions, so TOTA plus the added AJUS still
                ' equals the original net plus the carried adjustment.
                mCONCEPTO.Item("DEDU").Total += mCONCEPTO.Item("AJUS").Total
            Else
                ' The non-cash path applies the same truncation to CHEQ. For example, CHEQ 980.25
                ' with no carried adjustment becomes 980, and AJUS becomes 0.25.
                x_ntotal = CInt(Decimal.Truncate(CDec(mCONCEPTO.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                mCONCEPTO.Item("AJUS").Total = mCONCEPTO.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - x_ntotal
                mCONCEPTO.Item("CHEQ").Total = x_ntotal
                mCONCEPTO.Item("DEDU").Total += mCONCEPTO.Item("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds cash net pay to a whole amount and books the difference as REDO inside DEDU. Non-cash
    ''' workers pass through with no concept changed.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim x_nredo As Double, x_ntotal As Double
        Try
            mCONCEPTO = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with 0 decimals uses round-half-to-even by default. So 1234.5 becomes
                ' 1234 while 1235.5 becomes 1236, and 1234.56 becomes 1235.
                x_ntotal = Math.Round(CDbl(mCONCEPTO.Item("TOTA").Total), 0)
                x_nredo = CDbl(mCONCEPTO.Item("TOTA").Total) - x_ntotal
                ' The difference is rounded to 2 decimals to strip binary floating-point noise.
                ' For 1234.56 rounded to 1235 this gives -0.44.
                x_nredo = Math.Round(x_nredo, 2)
                mCONCEPTO.Item("REDO").Total = x_nredo
                mCONCEPTO.Item("TOTA").Total = x_ntotal
                ' A negative REDO lowers DEDU when the net was rounded up. In the example, DEDU
                ' drops by 0.44 while TOTA rises by 0.44.
                mCONCEPTO.Item("DEDU").Total += mCONCEPTO.Item("REDO").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified absence days for the period from the global absence table, unless a value
    ''' was captured. Overridable, so a derived class may replace the rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim x_nvalor As Integer = 0
            Dim x_findate As Date, x_iniDate As Date


            ' A captured value is copied as is, with no cap. Cap1 is left as captured.
            If mCONCEPTO.Item("DIASF").Capturado Then
                mCONCEPTO.Item("DIASF").Total = mCONCEPTO.Item("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                ' TipoCorteAusentismo "A" selects the cutoff window. Any other value uses the
                ' period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    x_iniDate = mPERIODO2.FechaCorteInicial
                    x_findate = mPERIODO2.FechaCorteFinal
                Else
                    x_iniDate = mPERIODO2.FechaInicial
                    x_findate = mPERIODO2.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, the start moves to that
                ' date. Absences before it are then ignored, for a window of 1 to 15 and a
                ' movement on day 10, only days 10 to 15 count.
                If mTRABAJADOR2.FechaUltimoMov >= x_iniDate And _
                mTRABAJADOR2.FechaUltimoMov <= x_findate Then
                    x_iniDate = mTRABAJADOR2.FechaUltimoMov
                End If

                ' Builds a DataTable.Select filter with the worker key, the inclusive date range
                ' written as day/month/year, and tipo 'F'. Single quotes in the key are doubled so
                ' the filter string stays well-formed.
                Dim x_sSQL As String = "(cve146='" & mTRABAJADOR2.Clave.Trim.Replace("'", "''") & "') and " & _
                "(fha194>='" & Format(x_iniDate, "dd/MM/yyyy") & "' and " & _
                "fha194<='" & Format(x_findate, "dd/MM/yyyy") & "') and (tipo ='F')"

                Dim dr As DataRow()

                ' The day count is the number of matching rows. Every row counts, so two rows with
                ' the same date add two days.
                dr = MOD_TABLAS.gdtFALTAS.Select(x_sSQL)
                x_nvalor = dr.Length

                'validadcion solo para diastrabajados empleados no personal autorizado
                If mTRABAJADOR2.ClaveTipoNomina.Trim = "1" And x_nvalor > 6 Then
                    ' For payroll type "1" the count is capped at 6. For example, 8 matching rows
                    ' give 6, while other payroll types keep the full count.
                    x_nvalor = 6
                End If

                ' Both Cap1 and Total receive the count, so later readers of either field see the
                ' computed days.
                mCONCEPTO.Item("DIASF").Cap1 = x_nvalor
                mCONCEPTO.Item("DIASF").Total = x_nvalor
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

End Class
