' Runs a special-period payroll calculation for one worker as part of CLS_SYTETIX's I_FORMULARIO
' implementation. ProcesarCalculoPeriodoEspecial calls a fixed chain of calculation methods on the
' same mCONCEPTOS collection, so each later step sees whatever earlier steps left there. The other
' two methods check the same flag but make no calls.
Imports LORVAVEX.ESPIRIT.CALCULO.MODELOS


Partial Public Class CLS_SYTETIX   'IMPLEMENTA LA INTERFAZ I_FORMULARIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Of the three methods, only this one is bound to I_FORMULARIO through an Implements clause.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Try

            ' A worker whose CalcularNomina is False gets no calls, so this method leaves
            ' mCONCEPTOS unchanged for that worker.
            If mTRABAJADOR.CalcularNomina Then

                Me.c_DVIG_DiasTrabajadosContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.p_01C_Sueldo_Contingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                ' This is the only step that receives mANUALES.
                Me.p_24_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'SE CALCULA PERC_PERCEPCIONES_
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'SE CALCULA EXEN_EXENTOS_NOMINA_
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'SE CALCULA DEDU_DEDUCCIONES_
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This runs last, after perceptions, exemptions and deductions have been computed.
                Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' An exception in any step skips the remaining steps. It is shown with the method name
            ' prefixed and not rethrown, so steps already run keep their effects and the caller
            ' carries on.
            Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Implements clause is commented out, so this method is reached only by direct calls.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            If mTRABAJADOR.CalcularNomina Then


            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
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
            Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub


End Class
