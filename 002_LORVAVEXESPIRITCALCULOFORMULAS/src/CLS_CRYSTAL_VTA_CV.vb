' Payroll formulas that each compute one concept for one worker and period. Every formula reads
' and writes concepts in the shared mCONCEPTOS collection, keyed by code, and hands its result
' back only through those objects. Most follow one pattern. When the concept is captured, Cap1 is
' a count of days priced at the worker's daily wage, or Cap2 or Cap3 is an amount taken as
' entered. When it is not captured, the days are read from a companion concept that an earlier
' capture or calculation filled. Concepts 01, 01A, 01B, 03 and 04 add their totals to the PGR1
' accumulator. Each formula ends by setting Exento to zero, so Gravado equals Total. Exceptions
' are shown in a message box and not rethrown.
#Region " IMPORTS "

Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms
Imports Procnasa.Datos
Imports CR_ESPIRIT.VISTAS.CLS_CRYSTAL_VisorReportes

#End Region

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

#Region " VARIABLES PRIVADAS "
    Private OPERACION As String
#End Region

#Region "FORMULAS"

    ''' <summary>
    ''' Computes the salary concept 01. A captured Cap1 is a number of days, priced at the daily
    ''' wage and also written to DNOM. A captured Cap2 is an amount taken as is. When 01 is not
    ''' captured, the days come from DVIG, or from the validity-based daily wage in mode "N".
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal modo As String) As Object
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                If .Item("01").Capturado Then

                    ''OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALENTE DE DIAS A PAGAR

                    If .Item("01").Cap1 <> 0 Then

                        ' DNOM is assigned here, not added to, so p_02_SeptimoDia must run after
                        ' this formula. Its seventh-day days are added to DNOM with +=, and if it
                        ' ran first, this line would overwrite them.
                        .Item("DNOM").Total = .Item("01").Cap1

                        ' For example, a daily wage of 200 and Cap1 of 15 days give a Total of
                        ' 3000.
                        .Item("01").Total = mTRAB.SueldoDiario * .Item("01").Cap1


                    ' An amount in Cap2 is paid as entered; no days are recorded in DNOM on this
                    ' path.
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        ' Captured with both Cap1 and Cap2 at zero, the salary is zero.
                        .Item("01").Total = 0
                    End If
                Else


                    ' Not captured: if DVIG was captured, its total is the number of days to pay.
                    If .Item("DVIG").Capturado Then

                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRAB.SueldoDiario * .Item("01").Cap1

                    Else

                        ' Cap1 receives the DVIG total here as well, because the fallback branch
                        ' below multiplies the wage by Cap1.
                        .Item("01").Cap1 = .Item("DVIG").Total

                        mTRAB.LoadKardexBasico()

                        ' The condition uses And, not AndAlso, so
                        ' GetValidaSueldosVigenciaMovimiento is evaluated even when modo is not
                        ' "N". Only mode "N" takes the validity path.
                        If mTRAB.GetValidaSueldosVigenciaMovimiento(mTRAB.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then
                            mTRAB.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRAB, mPERIODO.TipoNomina.ToString().Trim())

                            ' vig_sueldo_diario is read after the preceding call on the worker and
                            ' becomes the Total directly, without being multiplied by Cap1.
                            .Item("01").Total = mTRAB.vig_sueldo_diario

                        Else

                            ' Fallback when the validity check fails or the mode is not "N": DVIG
                            ' days times daily wage, as in the captured-DVIG branch.
                            .Item("01").Total = mTRAB.SueldoDiario * .Item("01").Cap1

                        End If

                    End If

                End If
                ' Exento is zero, so the whole Total is Gravado. PGR1 is added to rather than
                ' assigned, so calling this formula twice for the same worker counts the salary
                ' twice.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                .Item("PGR1").Total += .Item("01").Total
            End With

        Catch ex As Exception
            ' The error is only displayed. Concepts already changed stay changed; for example,
            ' Total may be set while PGR1 has not yet received it.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fee concept 01A: a captured Cap1 is the amount itself, not days; otherwise the worker's
    ''' monthly salary is used.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            'Inicializa la instancia de la coleccion de conceptos
            With mCONCEPTOS

                'verifica si tiene captura
                If .Item("01A").Capturado Then
                    'Actualiza el total de acuerdo con el monto capturado
                    .Item("01A").Total = .Item("01A").Cap1
                Else 'En caso no existir la captura, toma el sueldo mensual de la tabla de trabajador

                    'Actualiza el total de acuerdo el sueldo mensual
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                'asigna el total del concepto c/ disciplina
                .Item("PGR1").Total += .Item("01A").Total

                'totalizacion del concepto Necesario para la generacion del recibo
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 01B only changes its Total when captured. When it is not captured, whatever Total
    ''' the concept already holds is still added to PGR1 and taxed in full.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try


            'Inicializa la instancia de la coleccion de conceptos
            With mCONCEPTOS

                'verifica si tiene captura
                If .Item("01B").Capturado Then
                    'Actualiza el total de acuerdo con el monto capturado
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                'asigna el total del concepto c/ disciplina
                .Item("PGR1").Total += .Item("01B").Total

                'totalizacion del concepto Necesario para la generacion del recibo
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Seventh-day concept 02. Its Total is not added to PGR1. On capture, Cap1 days are priced at
    ''' the daily wage, added to DNOM and stored in SEPD. Without capture, the days come from SEPD.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        ' DNOM is accumulated, so with 01 run first with Cap1 of 6 and this
                        ' concept captured with Cap1 of 1, DNOM ends at 7. SEPD, by contrast, is
                        ' overwritten with the captured days.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Cap2, then Cap3, are amounts paid as entered; the first non-zero of Cap1,
                    ' Cap2, Cap3 wins.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' The comparison with "NO" is exact and case-sensitive. Any other value,
                    ' including lower case, takes SEPD.Total instead of SEPD.Cap1.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mConcepto.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        mConcepto.Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' For example, 1 seventh day at a daily wage of 200 gives a Total of 200.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' mCONCEPTOS.Item("02") is the same concept held in mConcepto, so these lines act
                ' on the object the With block refers to.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences 02A, a deduction. Captured days are stored in DIASF and priced
    ''' negative. Without capture, the DIASF days are used.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02A")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' The sign is flipped for days only: 2 days at 200 give -400. Amounts in
                        ' Cap2 or Cap3 are kept with the sign they were entered with.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Cap1 mirrors the DIASF days so the concept shows the day count even when it
                    ' was not captured.
                    mConcepto.Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Either way the deduction is DIASF days times the daily wage, negated; for
                    ' example, 15 days at 200 give -3000.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        'procedimiento de descuento para dias sin falta
                        'SE CAMBIO EL CONCEPTO PARA ACEPTAR SEPTIMO DIA 12-05-04
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sick-leave deduction 02B, following the 02A pattern with its days kept in DINCAP.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02B")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Maternity-leave deduction 02C, following the 02A pattern with its days kept in DIASM.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02C")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk leave deduction 02D, following the 02A pattern with its days kept in DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02D")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 02E, following the 02A pattern with its days kept in DIASO.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02E")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid-leave deduction 02F, following the 02A pattern with its days kept in DIASP.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02F")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Late-arrival deduction 02G, following the 02A pattern with its days kept in DIASR. Here too
    ''' the days are charged at the full daily wage each.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02G")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suspension deduction 02H, following the 02A pattern with its days kept in DIASS.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try
            mConcepto = mCONCEPTOS.Item("02H")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 02A, with the days kept in DIASC, except that the days are paid positive,
    ''' captured or not.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02I")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' Unlike the deductions above, no -1 factor is applied: 3 days at 200 give
                        ' +600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DIASC").Total
                    ''PERMISOS CON SUELDO NO SE DA DE BAJA 2 - 03 - 2005
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave 02P is paid positive. A captured Cap1 is an amount, not days, and Cap2 and
    ''' Cap3 are not consulted. Without capture, the DPXP days are priced at the daily wage.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02P")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If

                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' For example, 5 DPXP days at a daily wage of 200 give 1000, with Cap1 set to
                    ' 5.
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-rest deduction 02J, following the 02A pattern with its days kept in DIASX.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mConcepto As CLS_CONCEPTO
        Try

            mConcepto = mCONCEPTOS.Item("02J")
            With mConcepto
                If .Capturado = True Then
                    'OBTIENE SUELDO DIARIO PARA CALCULAR SU EQUIVALE

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    mConcepto.Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions 03 have no Capturado test; the first non-zero of Cap1, Cap2 and Cap3 becomes the
    ''' Total. All are amounts, not days.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            'Inicializa la instancia de la coleccion de conceptos
            With mCONCEPTOS

                'verifica si tiene captura
                If .Item("03").Cap1 <> 0 Then
                    'Actualiza el total de acuerdo con el monto capturado
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    'Actualiza el total de acuerdo con el monto capturado
                    .Item("03").Total = .Item("03").Cap2
                ' If all three are zero, Total keeps whatever value it already had, and that value
                ' is still added to PGR1.
                ElseIf .Item("03").Cap3 <> 0 Then
                    'Actualiza el total de acuerdo con el monto capturado
                    .Item("03").Total = .Item("03").Cap3
                End If

                'asigna el total del concepto c/ disciplina
                .Item("PGR1").Total += .Item("03").Total

                'totalizacion del concepto Necesario para la generacion del recibo
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function


    '04-01-2010
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Holds the result of the extra-rooms calculation; only its first row is read.
        Dim dt As New DataTable
        Try
            'Inicializa la instancia de la coleccion de conceptos
            With mCONCEPTOS
                Dim row As DataRow

                Dim costo As Double = 0
                Dim cantidad As Integer = 0
                ' Total is reset first, so if the non-captured lookup returns no table, the
                ' concept pays zero instead of a leftover value.
                .Item("04").Total = 0

                'verifica si tiene captura
                If .Item("04").Capturado Then
                    'Actualiza el total de acuerdo con el monto capturado
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else

                    ' Without capture, the cost and number of rooms for the period come from
                    ' CLS_CALCULO.CalculoCuartosExtras. It receives the trimmed company and worker
                    ' keys, the period dates, the per-room rate and the upper-cased form key.
                    dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), _
                    mTRABAJADOR.Clave.Trim(), _
                    mPERIODO.FechaInicial, _
                    mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim())
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            row = dt.Rows(0)
                            ' A DBNull column counts as zero. IIf evaluates both branches before
                            ' choosing, and CInt rounds a fractional room count to the nearest
                            ' even integer on a tie.
                            costo = IIf(Not IsDBNull(row.Item("COSTO_TOTAL")), row.Item("COSTO_TOTAL"), 0)
                            cantidad = CInt(IIf(Not IsDBNull(row.Item("TOTAL_CUARTOS")), row.Item("TOTAL_CUARTOS"), 0))
                        End If
                        ' An empty table leaves costo and cantidad at zero, so Cap1 and Total
                        ' become zero. If no table is returned at all, Cap1 is left untouched.
                        .Item("04").Cap1 = cantidad
                        .Item("04").Total = costo
                    End If
                End If
                'asigna el total del concepto c/ disciplina
                .Item("PGR1").Total += .Item("04").Total

                'totalizacion del concepto Necesario para la generacion del recibo
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception
            ' Errors are displayed and swallowed. If the lookup fails, Total stays at the zero set
            ' above and PGR1 is not updated.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


#End Region

End Class
