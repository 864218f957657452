' Computes payroll deduction concepts for one worker and period. Each formula writes the Total,
' and sometimes Cap1, of entries in a shared concept collection keyed by code strings such as "66"
' or "AJUS". Every formula receives the worker, the period and the collection, reads captured
' values Cap1 to Cap3 or other concepts' totals, and stores its result in place. No function sets
' a return value, so callers see the results only through the collection. Several formulas read
' totals that other formulas fill, such as "56", "DNOM", "TOTA", "CHEQ" and "DEDU", so they must
' run after those are computed. Each formula catches its own exceptions and shows them in a
' message box prefixed with its name.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.HERRAMIENTAS
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports CLOSED.CLS_ACCESO_DATOS


Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO


#Region "Atributos"

#Region "Variables"



#End Region

#Region "Nombres de las Formulas"


#End Region

#End Region

#Region "Formulas"


    ''' <summary>
    ''' Concept 66 is charged only while concept 56 has a nonzero total; otherwise it is forced to
    ''' zero. A captured value wins over the computed one. The computed one spreads
    ''' gPARAMS02.PolizaSeguroInfonavit across the periods of a bimester and closes with the
    ''' remainder at bimester end.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Concept 56 gates this charge. A zero total there clears concept 66 below, even when
            ' 66 was captured.
            If mCONCs.ITEM("56").Total <> 0 Then
                If mCONCs.ITEM("66").Capturado Then
                    ' The first nonzero of Cap1, Cap2 and Cap3 is taken, in that order. For Cap1 =
                    ' 0, Cap2 = 120 and Cap3 = 80, the total is 120.
                    If mCONCs.ITEM("66").Cap1 <> 0 Then
                        mCONCs.ITEM("66").Total = mCONCs.ITEM("66").Cap1
                    ElseIf mCONCs.ITEM("66").Cap2 <> 0 Then
                        mCONCs.ITEM("66").Total = mCONCs.ITEM("66").Cap2
                    ElseIf mCONCs.ITEM("66").Cap3 <> 0 Then
                        mCONCs.ITEM("66").Total = mCONCs.ITEM("66").Cap3
                    Else
                        ' All three captures are zero when this branch is reached, so this writes
                        ' zero.
                        mCONCs.ITEM("66").Total = mCONCs.ITEM("66").Cap1
                    End If

                Else
                    ' AcumuladoBimestral comes from the annual collection, not the period one.
                    ' Once it reaches the policy amount, nothing more is charged.
                    If mANUALES2.ITEM("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If mPER.IsBimestreFin Then
                            ' At the last period of the bimester the charge is the exact
                            ' remainder, which absorbs rounding in earlier shares. With a policy
                            ' of 30 and 22.50 already accumulated, this period charges 7.50.
                            mCONCs.ITEM("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES2.ITEM("66").AcumuladoBimestral
                        Else
                            ' Earlier periods charge an even share: a policy of 30 over
                            ' PeriodosBimestre = 4 gives 7.50 per period. The share does not look
                            ' at what is already accumulated; only the check above stops the
                            ' charging.
                            mCONCs.ITEM("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPER.PeriodosBimestre
                        End If
                    Else
                        mCONCs.ITEM("66").Total = 0
                    End If
                End If
            Else
                mCONCs.ITEM("66").Total = 0
            End If


        Catch ex As Exception
            ' Any exception is shown to the user and swallowed, so the run continues with concept
            ' 66 left as far as it was written.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 into the total of concept 67. When nothing was captured, the total
    ''' keeps the value it already had, because it is not reset to zero.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("67").Capturado Then
                mCONCs.ITEM("67").Total = mCONCs.ITEM("67").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule as the other simple formulas: Cap1 becomes the total of concept 68
    ''' only when Capturado is set.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("68").Capturado Then
                mCONCs.ITEM("68").Total = mCONCs.ITEM("68").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only: Cap2 and Cap3 are ignored, and an uncaptured concept 68A keeps its previous
    ''' total.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("68A").Capturado Then
                mCONCs.ITEM("68A").Total = mCONCs.ITEM("68A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes concept 69 from Cap1 when captured. d_69_NotasConsumo_ applies the same rule to the
    ''' same key, so either one yields the same total.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("69").Capturado Then
                mCONCs.ITEM("69").Total = mCONCs.ITEM("69").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Capture-only formula for concept 70. Cap1 is used directly as the amount, and no worker or
    ''' period data is read.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("70").Capturado Then
                mCONCs.ITEM("70").Total = mCONCs.ITEM("70").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 71D takes Cap1 as its total only when captured. A captured zero still overwrites an
    ''' earlier total with zero.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("71D").Capturado Then
                mCONCs.ITEM("71D").Total = mCONCs.ITEM("71D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 72 receives Cap1 unchanged when Capturado is set.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("72").Capturado Then
                mCONCs.ITEM("72").Total = mCONCs.ITEM("72").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 73 copies Cap1 when captured. d_73_CuotaEMME_ applies the identical rule to the same
    ''' key.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("73").Capturado Then
                mCONCs.ITEM("73").Total = mCONCs.ITEM("73").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 74 takes Cap1 when captured and is otherwise left as it was.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("74").Capturado Then
                mCONCs.ITEM("74").Total = mCONCs.ITEM("74").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Capture-only: concept 75 takes Cap1 when captured and is otherwise left as it was.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("75").Capturado Then
                mCONCs.ITEM("75").Total = mCONCs.ITEM("75").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 77, a captured Cap1 wins. Otherwise workers whose type starts with "SM" get an
    ''' amount that depends on the company key. All other workers keep their existing total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCs.ITEM("77").Capturado Then
                mCONCs.ITEM("77").Total = mCONCs.ITEM("77").Cap1

            ElseIf Mid(mTRAB.TipoTrabajador.Trim, 1, 2) = "SM" Then
                If mTRAB.ClaveCompania.Trim = "001" Or mTRAB.ClaveCompania.Trim = "002" Then
                    ' Five percent of the daily wage times the DNOM total: a daily wage of 400
                    ' with DNOM = 7 gives 400 × 0.05 × 7 = 140. DNOM must already be calculated
                    ' when this runs.
                    mCONCs.ITEM("77").Total = mTRAB.SueldoDiario * 0.05 * mCONCs.ITEM("DNOM").Total
                End If
                ' Company 004 gets a fixed 284, independent of wage or DNOM. Company keys other
                ' than 001, 002 and 004 leave the total untouched.
                If mTRAB.ClaveCompania.Trim = "004" Then
                    mCONCs.ITEM("77").Total = 284
                End If
            End If
        Catch ex As Exception
            ' Errors are reported with the formula name and not rethrown.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 78 takes Cap1 when captured.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("78").Capturado Then
                mCONCs.ITEM("78").Total = mCONCs.ITEM("78").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 78A takes Cap1 when captured and keeps its prior total otherwise.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("78A").Capturado Then
                mCONCs.ITEM("78A").Total = mCONCs.ITEM("78A").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 79 takes Cap1 when captured.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("79").Capturado Then
                mCONCs.ITEM("79").Total = mCONCs.ITEM("79").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 80 takes Cap1 when captured.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("80").Capturado Then
                mCONCs.ITEM("80").Total = mCONCs.ITEM("80").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 81 takes Cap1 when captured.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("81").Capturado Then
                mCONCs.ITEM("81").Total = mCONCs.ITEM("81").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 82 takes Cap1 when captured.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("82").Capturado Then
                mCONCs.ITEM("82").Total = mCONCs.ITEM("82").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 83 takes Cap1 when captured.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("83").Capturado Then
                mCONCs.ITEM("83").Total = mCONCs.ITEM("83").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 84 takes Cap1 when captured.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("84").Capturado Then
                mCONCs.ITEM("84").Total = mCONCs.ITEM("84").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 84A takes Cap1 when captured.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("84A").Capturado Then
                mCONCs.ITEM("84A").Total = mCONCs.ITEM("84A").Cap1

            End If
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same key and rule as d_69_DESCUENTO_TIENDA_. Whichever runs sets concept 69 to the
    ''' captured Cap1.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("69").Capturado Then
                mCONCs.ITEM("69").Total = mCONCs.ITEM("69").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same key and rule as d_73_CUOTA_REPOSICION_EQ_ for concept 73.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("73").Capturado Then
                mCONCs.ITEM("73").Total = mCONCs.ITEM("73").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A second formula for concept 77. Unlike d_77_CUOTA_SINDICAL_MUSICOS_, it always starts from
    ''' zero and charges either captured hours at an hourly rate or a captured amount.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            ' Resetting first means an uncaptured concept, or one with both captures at zero, ends
            ' at zero rather than keeping an earlier total.
            mCONCs.ITEM("77").Total = 0
            If mCONCs.ITEM("77").Capturado Then
                If mCONCs.ITEM("77").Cap1 <> 0 Then
                    ' Cap1 counts hours, and the hourly rate is the daily wage over an 8-hour day.
                    ' With SueldoDiario = 400 and Cap1 = 3, the total is 400 / 8 × 3 = 150.
                    mCONCs.ITEM("77").Total = mTRAB.SueldoDiario / 8 * mCONCs.ITEM("77").Cap1
                End If
                ' Cap2 is a direct amount checked second, so when both are captured it replaces
                ' the hours-based value: Cap1 = 3 and Cap2 = 50 give 50.
                If mCONCs.ITEM("77").Cap2 <> 0 Then
                    mCONCs.ITEM("77").Total = mCONCs.ITEM("77").Cap2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Capture-only: concept 85 takes Cap1 when captured.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("85").Capturado Then
                mCONCs.ITEM("85").Total = mCONCs.ITEM("85").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 86 takes Cap1 when captured.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("86").Capturado Then
                mCONCs.ITEM("86").Total = mCONCs.ITEM("86").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 87 takes Cap1 when captured.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("87").Capturado Then
                mCONCs.ITEM("87").Total = mCONCs.ITEM("87").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 90 takes Cap1 when captured.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("90").Capturado Then
                mCONCs.ITEM("90").Total = mCONCs.ITEM("90").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: concept 91 takes Cap1 when captured.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCs.ITEM("91").Capturado Then
                mCONCs.ITEM("91").Total = mCONCs.ITEM("91").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 does not depend on capture. Its amount is looked up from the trimmed worker key,
    ''' the period's current sequence and the period key, then copied to the total.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Cap1 is overwritten on every run, so any value typed into it is replaced by the
            ' lookup result.
            mCONCs.ITEM("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
            mCONCs.ITEM("99").Total = mCONCs.ITEM("99").Cap1

        Catch ex As Exception
            ' If the lookup throws, neither Cap1 nor Total of concept 99 is changed.
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cuts the net pay down to whole units and records the cut-off fraction as concept AJUS, which
    ''' is added to deductions. Cash workers are adjusted on TOTA and all others on CHEQ. The
    ''' worker's AJUSTE_anterior is added to the net before truncating.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ajuste As Integer


            ' UCase and Trim make the match ignore case and surrounding spaces. Any other payment
            ' type falls to the CHEQ branch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Decimal.Truncate drops the fraction toward zero: TOTA = 1234.56 with
                ' AJUSTE_anterior = 0.30 gives 1234.86 and ajuste = 1234. Convert.ToInt32 throws
                ' on sums outside the Int32 range, and that happens before any total changes.
                ajuste = Convert.ToInt32(Decimal.Truncate(mCONCs.ITEM("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                ' The fraction must be taken from TOTA before the next line overwrites it; in the
                ' example AJUS = 0.86. For a negative sum such as -5.40, truncation gives -5 and
                ' AJUS = -0.40.
                mCONCs.ITEM("AJUS").Total = mCONCs.ITEM("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - ajuste
                mCONCs.ITEM("TOTA").Total = ajuste
                ' Adding AJUS to DEDU keeps deductions in step with the lowered net: DEDU rises by
                ' 0.86 as TOTA falls by 0.86.
                mCONCs.ITEM("DEDU").Total = mCONCs.ITEM("DEDU").Total + mCONCs.ITEM("AJUS").Total
            Else
                ' Same steps for non-cash workers, using CHEQ as the net amount.
                ajuste = Convert.ToInt32(Decimal.Truncate(mCONCs.ITEM("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                mCONCs.ITEM("AJUS").Total = mCONCs.ITEM("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - ajuste
                mCONCs.ITEM("CHEQ").Total = ajuste
                mCONCs.ITEM("DEDU").Total = mCONCs.ITEM("DEDU").Total + mCONCs.ITEM("AJUS").Total
            End If


        Catch ex As Exception
            ' An overflow or lookup error is reported here and the run continues.
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash workers only, rounds TOTA to a whole unit and books the difference as concept REDO,
    ''' added to deductions. Other payment types are left untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim redo As Double
            Dim totGeneral As Double
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with zero digits rounds half to even, so 1234.50 becomes 1234 and
                ' 1235.50 becomes 1236.
                totGeneral = System.Math.Round(mCONCs.ITEM("TOTA").Total, 0)
                ' The difference is positive when rounding went down and negative when it went up:
                ' 1234.56 rounds to 1235, giving REDO = -0.44. If TOTA is already whole, REDO is
                ' zero.
                redo = mCONCs.ITEM("TOTA").Total - totGeneral
                ' Rounding to two decimals removes floating-point residue left by the subtraction,
                ' such as -0.4399999.
                redo = System.Math.Round(redo, 2)
                mCONCs.ITEM("REDO").Total = redo
                mCONCs.ITEM("TOTA").Total = totGeneral
                ' DEDU absorbs the difference, so deductions move opposite to TOTA by the same
                ' amount; in the example DEDU drops by 0.44.
                mCONCs.ITEM("DEDU").Total = mCONCs.ITEM("DEDU").Total + mCONCs.ITEM("REDO").Total
            End If


        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
