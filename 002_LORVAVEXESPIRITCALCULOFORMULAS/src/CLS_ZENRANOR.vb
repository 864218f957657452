Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS_GLOBALMTTE
Imports PROCNASA.NEGOCIOS.MOD_CONSULTAS
Imports LORVAVEX.ESPIRIT.CALCULO.RESULTADOS
Imports LORVAVEX.ESPIRIT.MOD_DEFINICIONES
Imports PROCNASA.NEGOCIOS.CLS_TRABAJADOR
Imports LORVAVEX_WEB.MOD_LAYER_NEGOCIOS
Imports PROCNASA.NEGOCIOS

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    Dim OPERACION As String
    '**************************************************************
    '**************************************************************
    '                       P_01__SUELDO
    '**************************************************************
    '**************************************************************
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' TRABAJADOR, CONCEPTOS and mPERIODO_A_CALCULAR are only second names for the arguments.
        ' The concept objects are reference types, so every assignment through CONCEPTOS changes
        ' the collection the caller passed in.
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_A_CALCULAR As CLS_PERIODO
        Try
            ' In the movement branch DiasNormales and Percepcion both hold money amounts, not day
            ' counts, and their sum becomes the Total of concept 01.
            Dim DiasNormales As Double
            Dim Percepcion As Double
            Dim adias_a_calcular As Integer
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            mPERIODO_A_CALCULAR = mPERIODO
            'PAGO NORMAL DE SUELDO
            'CON LA VIGENCIA
            If CONCEPTOS("01").Capturado = True Then
                If CONCEPTOS.Item("01").Cap1 <> 0 Then
                    ' DNOM.Total is assigned, not added to. p_02_SeptimoDia adds its own captured
                    ' days onto DNOM, so it must run after this method for both counts to survive.
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                    ' Example: Cap1 = 7 days and SueldoDiario = 300 give a Total of 2100 and
                    ' DNOM.Total = 7.
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                    ' A captured amount in Cap2 becomes the Total directly and leaves DNOM
                    ' unchanged.
                    CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                Else
                    CONCEPTOS.Item("01").Total = 0
                End If
            Else
                ' When nothing was captured, the day count comes from DVIG.Total and is stored in
                ' Cap1, so the concept records the days it was paid for even when nobody entered
                ' them.
                CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total  'DIAS DE VIGENCIA SIN DIAS OFICIALES
                'AQUI SE RESTAN LOS DIAS DE MOVIMIENTO QUE ESTEN DENTRO DEL RANGO DE TIEMPO EXTRA
                ' 7/III/03 
                If TRABAJADOR.MovimientoEnPeriodoActual(TRABAJADOR, mPERIODO_A_CALCULAR.FechaInicial, mPERIODO_A_CALCULAR.FechaFinal) Then

                    ' With adias_a_calcular at 0, the subtraction leaves DiasMovimiento whole in
                    ' both products below.
                    adias_a_calcular = 0
                    ' Example: DVIG = 15, DiasMovimiento = 5, SueldoDiario = 300 and
                    ' SalarioAnterior = 280 give Percepcion = 300 × 5 = 1500 and DiasNormales =
                    ' 280 × (15 − 5) = 2800, so the Total is 4300. If DiasMovimiento exceeds DVIG,
                    ' the second product turns negative.
                    Percepcion = TRABAJADOR.SueldoDiario * (TRABAJADOR.DiasMovimiento - adias_a_calcular)
                    DiasNormales = TRABAJADOR.SalarioAnterior * (CONCEPTOS.Item("DVIG").Total - (TRABAJADOR.DiasMovimiento - adias_a_calcular))

                    CONCEPTOS.Item("01").Total = Percepcion + DiasNormales
                Else
                    ' Without a movement, every DVIG day is paid at the current SueldoDiario,
                    ' using the Cap1 just assigned; for example, 15 days at 300 give 4500.
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                End If

            End If
            ' Exento is forced to 0, so Gravado always equals Total for this concept, including
            ' when Total is zero.
            CONCEPTOS.Item("01").Exento = 0

            CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento
            ' PGR1.Total is only added to here. It keeps whatever the collection held before, and
            ' running this method twice in one calculation counts concept 01 twice.
            CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Total + CONCEPTOS.Item("01").Total
        Catch ex As Exception
            ' Any exception stops the remaining steps and is only displayed. The method then
            ' returns normally, so nothing reaches the caller.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02_SeptimoDia()
    '**************************************************************
    '**************************************************************
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'CON LA VIGENCIA
            Dim c_sdia As CLS_CONCEPTO
            ' c_sdia refers to the concept object itself, so setting its Cap1 and Total below
            ' updates the entry inside mCONCEPTOS.
            c_sdia = mCONCEPTOS("02")

            If c_sdia.Capturado = True Then
                ' Example: Cap1 = 1 day with SueldoDiario = 300 gives Total 300 and adds 1 to
                ' DNOM.Total.
                If c_sdia.Cap1 <> 0 Then
                    c_sdia.Total = c_sdia.Cap1 * mTRABAJADOR.SueldoDiario
                    ' Unlike p_01_Sueldo, which assigns DNOM.Total, this line adds to it. Calling
                    ' this method before p_01_Sueldo's captured branch would let that branch
                    ' overwrite these days.
                    mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Total + c_sdia.Cap1

                    ' SEPD.Total is overwritten with the captured days, so later readers of SEPD
                    ' see the entered figure.
                    mCONCEPTOS("SEPD").Total = c_sdia.Cap1


                ElseIf c_sdia.Cap2 <> 0 Then
                    ' Cap2 and then Cap3 are taken as amounts exactly as entered; DNOM and SEPD
                    ' are left unchanged in these branches.
                    c_sdia.Total = c_sdia.Cap2

                ElseIf c_sdia.Cap3 <> 0 Then
                    c_sdia.Total = c_sdia.Cap3


                Else
                    c_sdia.Total = 0
                End If
            Else
                ' Only the exact text "NO" selects SEPD.Cap1. Any other PagoVigencia value takes
                ' SEPD.Total as the day count.
                If gPARAMS02.PagoVigencia = "NO" Then
                    c_sdia.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                Else
                    c_sdia.Cap1 = mCONCEPTOS.Item("SEPD").Total
                End If


                ' The not-captured Total is the chosen SEPD day count times SueldoDiario; for
                ' example, 1 day at 300 gives 300.
                c_sdia.Total = c_sdia.Cap1 * mTRABAJADOR.SueldoDiario()
            End If
            ' Gravado ends equal to Total. This method does not touch PGR1.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02A_
    '**************************************************************
    '**************************************************************
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_faltas As CLS_CONCEPTO
        Try
            ' c_faltas is the 02A concept object in the collection, so all writes below land
            ' there.
            c_faltas = mCONCEPTOS("02A")
            'CON LA VIGENCIA
            If c_faltas.Capturado = True Then
                If c_faltas.Cap1 <> 0 Then
                    ' The captured day count replaces DIASF.Total, so other code reading DIASF
                    ' sees the entered days.
                    mCONCEPTOS.Item("DIASF").Total = c_faltas.Cap1
                    ' The -1 factor makes this a deduction: 3 days at SueldoDiario 300 give -900.
                    c_faltas.Total = c_faltas.Cap1 * mTRABAJADOR.SueldoDiario() * -1
                ElseIf c_faltas.Cap2 <> 0 Then
                    ' Cap2 and Cap3 are used as entered with no sign change, so a positive amount
                    ' here stays positive, unlike the Cap1 path.
                    c_faltas.Total = c_faltas.Cap2
                ElseIf c_faltas.Cap3 <> 0 Then
                    c_faltas.Total = c_faltas.Cap3
                Else
                    c_faltas.Total = 0
                End If
            Else

                ' When nothing was captured, DIASF.Total drives both the stored Cap1 and the
                ' negative Total. With DIASF at 0 the Total is 0.
                c_faltas.Cap1 = mCONCEPTOS.Item("DIASF").Total
                c_faltas.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario() * -1
            End If
            c_faltas.Exento = 0
            ' Exento is 0, so the negative Total passes unchanged into Gravado.
            c_faltas.Gravado = c_faltas.Total - c_faltas.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02B_
    '**************************************************************
    '**************************************************************
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_incapEG As CLS_CONCEPTO
        Try
            ' This follows the same scheme as p_02A_FaltaInjust, with DINCAP as the companion day
            ' count.
            c_incapEG = mCONCEPTOS("02B")
            If c_incapEG.Capturado = True Then
                If c_incapEG.Cap1 <> 0 Then
                    ' DINCAP.Total is replaced by the captured days. The amount is the days times
                    ' SueldoDiario, made negative.
                    mCONCEPTOS.Item("DINCAP").Total = c_incapEG.Cap1
                    c_incapEG.Total = c_incapEG.Cap1 * mTRABAJADOR.SueldoDiario() * -1
                ElseIf c_incapEG.Cap2 <> 0 Then
                    c_incapEG.Total = c_incapEG.Cap2
                ElseIf c_incapEG.Cap3 <> 0 Then
                    c_incapEG.Total = c_incapEG.Cap3
                Else
                    c_incapEG.Total = 0
                End If
            Else
                ' Example: DINCAP = 2 and SueldoDiario = 300 give Cap1 = 2 and Total = -600.
                c_incapEG.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                c_incapEG.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario() * -1
            End If
            c_incapEG.Exento = 0

            c_incapEG.Gravado = c_incapEG.Total - c_incapEG.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02C_
    '**************************************************************
    '**************************************************************
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_maternidad As CLS_CONCEPTO
        Try
            ' This follows the same scheme as p_02A_FaltaInjust, with DIASM as the companion day
            ' count.
            c_maternidad = mCONCEPTOS("02C")
            If c_maternidad.Capturado = True Then
                If c_maternidad.Cap1 <> 0 Then
                    ' The captured days overwrite DIASM.Total before the negative amount is
                    ' computed.
                    mCONCEPTOS.Item("DIASM").Total = c_maternidad.Cap1
                    c_maternidad.Total = c_maternidad.Cap1 * mTRABAJADOR.SueldoDiario() * -1
                ElseIf c_maternidad.Cap2 <> 0 Then
                    c_maternidad.Total = c_maternidad.Cap2
                ElseIf c_maternidad.Cap3 <> 0 Then
                    c_maternidad.Total = c_maternidad.Cap3
                Else
                    c_maternidad.Total = 0
                End If
            Else
                ' Example: DIASM = 4 and SueldoDiario = 250 give Cap1 = 4 and Total = -1000.
                c_maternidad.Cap1 = mCONCEPTOS.Item("DIASM").Total
                c_maternidad.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario() * -1
            End If
            c_maternidad.Exento = 0
            c_maternidad.Gravado = c_maternidad.Total - c_maternidad.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02D_
    '**************************************************************
    '**************************************************************
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_trabajo As CLS_CONCEPTO
        Try
            ' This follows the same scheme as p_02A_FaltaInjust, with DIAST as the companion day
            ' count.
            c_trabajo = mCONCEPTOS("02D")
            If c_trabajo.Capturado = True Then
                If c_trabajo.Cap1 <> 0 Then
                    ' The captured days overwrite DIAST.Total. The Total is then the days times
                    ' SueldoDiario times -1.
                    mCONCEPTOS.Item("DIAST").Total = c_trabajo.Cap1
                    c_trabajo.Total = c_trabajo.Cap1 * mTRABAJADOR.SueldoDiario() * -1
                ElseIf c_trabajo.Cap2 <> 0 Then
                    c_trabajo.Total = c_trabajo.Cap2
                ElseIf c_trabajo.Cap3 <> 0 Then
                    c_trabajo.Total = c_trabajo.Cap3
                Else
                    c_trabajo.Total = 0
                End If
            Else
                ' When nothing was captured, DIAST.Total supplies both Cap1 and the negative
                ' Total; 0 days give 0.
                c_trabajo.Cap1 = mCONCEPTOS.Item("DIAST").Total
                c_trabajo.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario() * -1
            End If
            c_trabajo.Exento = 0
            c_trabajo.Gravado = c_trabajo.Total - c_trabajo.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02E_
    '**************************************************************
    '**************************************************************
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim c_solidario As CLS_CONCEPTO
        Try
            ' This follows the same scheme as p_02A_FaltaInjust, with DIASO as the companion day
            ' count.
            c_solidario = mCONCEPTOS("02E")
            If c_solidario.Capturado = True Then
                If c_solidario.Cap1 <> 0 Then
                    ' The captured days overwrite DIASO.Total and are charged as a negative amount
                    ' at SueldoDiario per day.
                    mCONCEPTOS.Item("DIASO").Total = c_solidario.Cap1
                    c_solidario.Total = c_solidario.Cap1 * mTRABAJADOR.SueldoDiario() * -1
                ElseIf c_solidario.Cap2 <> 0 Then
                    c_solidario.Total = c_solidario.Cap2
                ElseIf c_solidario.Cap3 <> 0 Then
                    c_solidario.Total = c_solidario.Cap3
                Else
                    c_solidario.Total = 0
                End If
            Else
                ' Example: DIASO = 1 and SueldoDiario = 300 give Cap1 = 1 and Total = -300.
                c_solidario.Cap1 = mCONCEPTOS.Item("DIASO").Total
                c_solidario.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario() * -1
            End If
            c_solidario.Exento = 0
            c_solidario.Gravado = c_solidario.Total - c_solidario.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02F_
    '**************************************************************
    '**************************************************************
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_sind_sueldo As CLS_CONCEPTO
        Try
            ' This follows the same scheme as p_02A_FaltaInjust, with DIASP as the companion day
            ' count.
            c_sind_sueldo = mCONCEPTOS("02F")
            If c_sind_sueldo.Capturado = True Then
                If c_sind_sueldo.Cap1 <> 0 Then
                    ' The captured days overwrite DIASP.Total. The negative Total is those days
                    ' times SueldoDiario.
                    mCONCEPTOS.Item("DIASP").Total = c_sind_sueldo.Cap1
                    c_sind_sueldo.Total = c_sind_sueldo.Cap1 * mTRABAJADOR.SueldoDiario() * -1
                ElseIf c_sind_sueldo.Cap2 <> 0 Then
                    c_sind_sueldo.Total = c_sind_sueldo.Cap2
                ElseIf c_sind_sueldo.Cap3 <> 0 Then
                    c_sind_sueldo.Total = c_sind_sueldo.Cap3
                Else
                    c_sind_sueldo.Total = 0
                End If
            Else
                ' When nothing was captured, Cap1 mirrors DIASP.Total and the Total is its
                ' negative value at SueldoDiario.
                c_sind_sueldo.Cap1 = mCONCEPTOS.Item("DIASP").Total
                c_sind_sueldo.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario() * -1
            End If
            c_sind_sueldo.Exento = 0
            c_sind_sueldo.Gravado = c_sind_sueldo.Total - c_sind_sueldo.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02G_
    '**************************************************************
    '**************************************************************
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_retardos As CLS_CONCEPTO
        Try
            ' This follows the same scheme as p_02A_FaltaInjust, with DIASR as the companion
            ' count.
            c_retardos = mCONCEPTOS("02G")
            If c_retardos.Capturado = True Then
                If c_retardos.Cap1 <> 0 Then
                    ' Cap1 here is also charged at a full SueldoDiario per unit and copied into
                    ' DIASR.Total.
                    mCONCEPTOS.Item("DIASR").Total = c_retardos.Cap1
                    c_retardos.Total = c_retardos.Cap1 * mTRABAJADOR.SueldoDiario() * -1
                ElseIf c_retardos.Cap2 <> 0 Then
                    c_retardos.Total = c_retardos.Cap2
                ElseIf c_retardos.Cap3 <> 0 Then
                    c_retardos.Total = c_retardos.Cap3
                Else
                    c_retardos.Total = 0
                End If
            Else
                ' Example: DIASR = 2 and SueldoDiario = 300 give Cap1 = 2 and Total = -600.
                c_retardos.Cap1 = mCONCEPTOS.Item("DIASR").Total
                c_retardos.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario() * -1
            End If
            c_retardos.Exento = 0
            c_retardos.Gravado = c_retardos.Total - c_retardos.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02H_
    '**************************************************************
    '**************************************************************
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_suspendido As CLS_CONCEPTO

        Try
            ' This follows the same scheme as p_02A_FaltaInjust, with DIASS as the companion day
            ' count.
            c_suspendido = mCONCEPTOS("02H")

            If c_suspendido.Capturado = True Then
                If c_suspendido.Cap1 <> 0 Then
                    ' The captured days overwrite DIASS.Total, and the Total is the negative of
                    ' those days times SueldoDiario.
                    mCONCEPTOS.Item("DIASS").Total = c_suspendido.Cap1
                    c_suspendido.Total = c_suspendido.Cap1 * mTRABAJADOR.SueldoDiario() * -1
                ElseIf c_suspendido.Cap2 <> 0 Then
                    c_suspendido.Total = c_suspendido.Cap2
                ElseIf c_suspendido.Cap3 <> 0 Then
                    c_suspendido.Total = c_suspendido.Cap3
                Else
                    c_suspendido.Total = 0
                End If
            Else
                ' When nothing was captured, DIASS.Total supplies Cap1 and the negative Total.
                c_suspendido.Cap1 = mCONCEPTOS.Item("DIASS").Total
                c_suspendido.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario() * -1
            End If
            c_suspendido.Exento = 0
            c_suspendido.Gravado = c_suspendido.Total - c_suspendido.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02I_
    '**************************************************************
    '**************************************************************
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_sind_sueldo As CLS_CONCEPTO
        Try
            ' The structure matches the 02A–02H methods, with DIASC as the companion day count.
            c_sind_sueldo = mCONCEPTOS("02I")
            If c_sind_sueldo.Capturado = True Then
                If c_sind_sueldo.Cap1 <> 0 Then
                    ' This branch has no -1 factor, so the captured DIASC days give a positive
                    ' amount; for example, 2 × 300 = 600.
                    mCONCEPTOS.Item("DIASC").Total = c_sind_sueldo.Cap1
                    c_sind_sueldo.Total = c_sind_sueldo.Cap1 * mTRABAJADOR.SueldoDiario()
                ElseIf c_sind_sueldo.Cap2 <> 0 Then
                    c_sind_sueldo.Total = c_sind_sueldo.Cap2
                ElseIf c_sind_sueldo.Cap3 <> 0 Then
                    c_sind_sueldo.Total = c_sind_sueldo.Cap3
                Else
                    c_sind_sueldo.Total = 0
                End If
            Else
                c_sind_sueldo.Cap1 = mCONCEPTOS.Item("DIASC").Total
                ' DIASC days are paid at the daily salary as a positive amount, the same as the
                ' captured-days branch above (c_DVIG already takes them out of worked days).
                c_sind_sueldo.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario()
            End If
            ' Exento is 0, so Gravado equals the positive Total.
            c_sind_sueldo.Exento = 0
            c_sind_sueldo.Gravado = c_sind_sueldo.Total - c_sind_sueldo.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       p_02P_
    '**************************************************************
    '**************************************************************
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_sind_sueldo As CLS_CONCEPTO
        Try
            ' Unlike the other 02 methods, a captured concept reads only Cap1.
            c_sind_sueldo = mCONCEPTOS("02P")
            If c_sind_sueldo.Capturado = True Then
                ' A captured Cap1 is an amount, not a day count, and is copied straight into
                ' Total. Cap2 and Cap3 are ignored and DPXP is not updated.
                If c_sind_sueldo.Cap1 <> 0 Then

                    c_sind_sueldo.Total = c_sind_sueldo.Cap1
                Else
                    c_sind_sueldo.Total = 0
                End If
            Else
                ' When nothing was captured, DPXP.Total days are paid at SueldoDiario as a
                ' positive amount; for example, 5 × 300 = 1500.
                c_sind_sueldo.Cap1 = mCONCEPTOS.Item("DPXP").Total
                c_sind_sueldo.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario()
            End If
            c_sind_sueldo.Exento = 0
            c_sind_sueldo.Gravado = c_sind_sueldo.Total - c_sind_sueldo.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '**************************************************************
    '**************************************************************
    '                       p_02J_
    '**************************************************************
    '**************************************************************
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_descanso As CLS_CONCEPTO
        Try
            ' This follows the same scheme as p_02A_FaltaInjust, with DIASX as the companion day
            ' count.
            c_descanso = mCONCEPTOS("02J")
            If c_descanso.Capturado = True Then
                If c_descanso.Cap1 <> 0 Then
                    ' The captured days overwrite DIASX.Total, and the Total is those days times
                    ' SueldoDiario times -1.
                    mCONCEPTOS.Item("DIASX").Total = c_descanso.Cap1
                    c_descanso.Total = c_descanso.Cap1 * mTRABAJADOR.SueldoDiario() * -1
                ElseIf c_descanso.Cap2 <> 0 Then
                    c_descanso.Total = c_descanso.Cap2
                ElseIf c_descanso.Cap3 <> 0 Then
                    c_descanso.Total = c_descanso.Cap3
                Else
                    c_descanso.Total = 0
                End If
            Else
                ' Example: DIASX = 3 and SueldoDiario = 300 give Cap1 = 3 and Total = -900.
                c_descanso.Cap1 = mCONCEPTOS.Item("DIASX").Total
                c_descanso.Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario() * -1
            End If
            c_descanso.Exento = 0
            c_descanso.Gravado = c_descanso.Total - c_descanso.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       P_03__COMISIONES
    '**************************************************************
    '**************************************************************
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Concept 03 has no Capturado check: the first non-zero of Cap1, Cap2 and Cap3
                ' becomes the Total as an amount. When all three are 0, Total keeps its prior
                ' value, and that value is still added to PGR1 below.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' Only Total is read here, so adding to PGR1 before setting Exento and Gravado
                ' gives the same sum.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       P_04__CUARTOS EXTRAS
    '**************************************************************
    '**************************************************************
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When concept 04 is not captured, its Total is left as it was and is still added
                ' to PGR1.
                If .Item("04").Capturado = True Then
                    ' Cap1 is a count priced at gPARAMS02.CuartosExtras each. When Cap1 is 0,
                    ' Total keeps its previous value and Cap2 is added onto that.
                    If .Item("04").Cap1 <> 0 Then .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    ' Cap2 is added on top as a plain amount: Cap1 = 4 at 50 plus Cap2 = 100 gives
                    ' 300.
                    .Item("04").Total = .Item("04").Total + .Item("04").Cap2
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       P_05__DIAS PENDIENTES
    '**************************************************************
    '**************************************************************
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''DIAS PENDIENTES
        Try
            With mCONCEPTOS
                ' DPEND.Total is cleared first, so it reads 0 whenever neither branch finds
                ' pending days. Concept 05's own Total is not cleared here.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado = True Then
                    ' In the captured branch, Cap1 days go to DPEND.Total and to 05.Cap1, and
                    ' 05.Total is those days times SueldoDiario.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario()
                    End If
                Else
                    ' The automatic case requires PercPeriodoAnt = 0 and a last movement of type
                    ' "A" or "R". All operands of And and Or are evaluated here.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall inside the previous period, with both ends
                        ' inclusive.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days from the movement date
                            ' to the current period's start. A movement on the 10th and a period
                            ' starting on the 16th of the same month give 6 pending days.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario()
                        End If
                    End If
                End If
                ' When no branch sets 05.Total, its earlier value is what gets added to PGR1.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    '**************************************************************
    '**************************************************************
    '                       P_06__DESTAJOS
    '**************************************************************
    '**************************************************************
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''06 DESTAJOS
        Try
            With mCONCEPTOS
                ' Concept 06 uses the same selection as p_03_Comisiones, with no Capturado check.
                ' The first non-zero capture field is the amount, and all zeros leave Total
                ' untouched.
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                ' The 06 Total, even a carried-over one, is added to the PGR1 running sum.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function
    '*********************************************************************************
    '*********************************************************************************
    '-----------------------p_07_NivelacionPuesto---------------------------------
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''07 NIVELACION PUESTO
        Try
            With mCONCEPTOS
                ' In the captured branch, Cap1 days are priced at SueldoDiario and Cap2 is added
                ' as an amount; for example, 2 × 300 + 50 = 650. When concept 07 is not captured,
                ' its Total stays as it was before being added to PGR1.
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
End Class
