' Runs the special-period payroll calculation for one worker by calling a fixed sequence of
' concept routines that share the worker, the period and the concept collection. After the
' perception steps, one tax routine is picked from concept 29's Reglamento, the period's
' Tabla_Ispt and gPARAMS02.ISPTProyectaPeriodo, and then the deduction and closing steps run. The
' contingency and second special entry points only check the worker's CalcularNomina flag. Every
' entry point catches its own errors and reports them in a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS.V2
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_ISPT
Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO


#Region "CALCULOS ESPECIALES NORMALES"


    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' Workers whose CalcularNomina is False get no calculation at all, and no error is
            ' raised.
            If mTRABAJADOR.CalcularNomina Then
                ' <1B> PERCEPCIONES 
                '***************************************************************
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The Reglamento read here comes from the concept collection. Only 80 and 86 lead
                ' to a tax step, so with any other value the run skips straight to
                ' d_55_PENSION_ALIMENTICIA_.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' The code code trims Tabla_Ispt before comparing, so " 99 " counts as "99" as
                    ' well.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Only the values 1, 2 and 3 call a routine. Any other value leaves the
                        ' period with no ISPT call.
                        Select Case gPARAMS02.ISPTProyectaPeriodo

                            Case 1
                                ' CALCULAR EL ISPT DIRECTAMENTE
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 2
                                ' USAR OTRA FORMULA  CALCULAR EL ISPT PROYECTADO AL PERIODO
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Case 3   ' USAR OTRA FORMULA  CALCULAR EL ISPT PROYECTADO AL PERIODO : CON SUBSIDICAR
                                ' Unlike cases 1 and 2, this routine takes an extra "N" argument.
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If
        Catch ex As Exception
            ' An exception stops the remaining steps for this worker. It is not rethrown, so the
            ' caller goes on as if the call returned normally.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Implements clause is commented out, so this method is not part of I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then


            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This method is also outside I_FORMULARIO, and it does nothing even when CalcularNomina is
    ''' True.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then


            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
