' Runs the special (out-of-cycle) payroll calculations for one worker: year-end bonus,
' savings-fund refund, profit sharing and a single bonus period, each exposed through
' I_FORMULARIO. Every entry point follows the same pipeline: it fills the specific perception
' concept, recomputes the perception, exempt, deductible and taxed totals, picks an income-tax
' routine, applies deductions, and finally totals deductions and the electronic payroll check. The
' steps share state only through the mTRABAJADOR, mPERIODO and mCONCEPTOS objects, so each step
' reads what earlier steps wrote and the call order matters. Errors are caught per worker and
' shown in a message box instead of being raised to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports MINETRA_LOGIC.GLOBALES
Imports LORVAVEX.ZALBENO.CALCULO
Imports LORVAVEX.ZALBENO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_NAR
        Implements I_FORMULARIO

#Region "ESPECIALES"
        ''' <summary>
        ''' Aguinaldo calculation. Concept "30" both receives the bonus and carries the Reglamento
        ''' number that selects the tax routine, and mANUALES is passed to the bonus and ISPT steps.
        ''' </summary>
        Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
            'ESTE PROCEDIMIENTO SE USARA PARA EL CALCULO DE AGUINALDO
            Try
                ' Workers not flagged for calculation skip the formula chain and go to
                ' c_NO_CALCULADO_INCAPACITADO.
                If mTRABAJADOR.CalcularNomina Then
                    'INICIO DE LAS FORMULAS
                    Me.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' These totals run after p_30_AGUINALDO_ so the bonus amount is included, and
                    ' before the tax step so it sees them.
                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Reglamento 80 dispatches on the global ISPTProyectaPeriodo setting and 86
                    ' goes to d_51x_REGLAMENTO_86_. Any other Reglamento, or a setting outside 1
                    ' to 3, leaves no ISPT routine called. Example: Reglamento 80 with setting 3
                    ' runs d_51_ISPT_ProyectaSUBSMen.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        'AQUI HAREMOS USO DEL NUEVO REGLAMENTO
                        Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' The annual adjustment runs whichever tax branch was taken, and it is the
                    ' only step here that receives mSALDOS and mHORAsEXTRAS.
                    Me.d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Perceptions are totaled a second time after the deduction steps, then
                    ' deductions are totaled, so both totals are refreshed before
                    ' c_CHEQ_NOMINA_ELECTRONICA_ runs.
                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '12 ABR 2013
                    Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_DOS_POR_CIENTO_SN_ runs last here and in the PTU and bonus flows, once all
                    ' totals are set.
                    Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Else
                    '29 DIC
                    Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

            Catch err As Exception
                ' The handler swallows the exception after showing it, so the caller keeps going,
                ' and any concepts written before the error keep their values.
                MessageBox.Show("CLS_CRYSTAL_NAR.ProcesarCalculoAguinaldo : " & err.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Savings-fund refund. Worker and company refund concepts are filled first, with saldos
        ''' and overtime data, and then the totals run. No tax or individual deduction routine is
        ''' called, and when CalcularNomina is False nothing is done for the worker.
        ''' </summary>
        Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
            'ESTE PROCEDIMIENTO SE USARA PARA EL CALCULO DEVOLUCION DE FONDO DE AHORRO
            Try
                If mTRABAJADOR.CalcularNomina Then

                    Me.p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Me.p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' The first c_PERC call precedes the exempt and taxed totals, and the second
                    ' precedes c_DEDU_DEDUCCIONES_, matching the aguinaldo order.
                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '12 ABR 2013
                    Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

            Catch err As Exception
                MessageBox.Show("CLS_CRYSTAL_NAR.ProcesarCalculoFondoAhorro : " & err.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Profit-sharing calculation. Unlike the other flows, it always uses
        ''' d_51x_REGLAMENTO_86_PTU_ with no Reglamento check, skips c_PGR1_PERCEPCION_GRAVADA_, and
        ''' totals perceptions only once.
        ''' </summary>
        Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
            'ESTE PROCEDIMIENTO SE USARA PARA EL CALCULO DE PTU
            Try
                If mTRABAJADOR.CalcularNomina Then
                    'ESTE PROGRAMA SALIO DE CONRPCION.txt

                    'NUEVA REFORMA FISCAL
                    Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Tax is computed after the exempt and deductible totals and before pensión
                    ' alimenticia, which the deduction total then includes.
                    Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Else
                    '29 DIC
                    Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

            Catch err As Exception
                MessageBox.Show("CLS_CRYSTAL_NAR.ProcesarCalculoPTU : " & err.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Single-period payment, used for the bonus in concept "29", whose Reglamento selects the
        ''' tax routine. mSALDOS and mHORAsEXTRAS are not passed to any step, there is no annual
        ''' adjustment, and a worker with CalcularNomina False is left untouched.
        ''' </summary>
        Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

            'ESTE PROCEDIMIENTO SE USARA PARA EL CALCULO DE PAGO DE NOMINA SOLO PARA UN PERIODO EN EL SIGUIENTE
            'MOMENTO HACEMOS USO DE ESTE PROCEDIMIENTO PARA EL CALCULO DE BONO
            Try
                If mTRABAJADOR.CalcularNomina Then

                    Me.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' With Reglamento 80, a period whose Tabla_Ispt trims to "99" uses the same
                    ' ISPTProyectaPeriodo dispatch as aguinaldo. Any other table value, such as
                    ' "01", goes to d_51_ISPT_SegunTabla.
                    If mCONCEPTOS("29").Reglamento = 80 Then
                        'AQUI HAREMOS USO DEL VIEJO REGLAMENTO

                        If mPERIODO.Tabla_Ispt.Trim = "99" Then

                            Select Case LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    Me.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            Me.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                    ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                        'AQUI HAREMOS USO DEL NUEVO REGLAMENTO
                        Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Pensión alimenticia is the only deduction routine applied in this flow, and
                    ' it runs after tax.
                    Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '12 ABR 2013
                    Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If
            Catch err As Exception
                ' Same per-worker catch as in the other flows, and the message starts with the
                ' method name only.
                MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & err.Message)
            End Try
        End Sub

#End Region

    End Class

End Namespace
