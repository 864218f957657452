' Runs the payroll calculation for one worker in two special cases, PTU and special periods. Each
' entry point checks the worker's CalcularNomina flag and, when it is set, calls a fixed chain of
' concept routines on this same instance. Every step receives the same worker, period and concept
' collection, so later steps see what earlier ones produced. Both chains run the same first group
' of perception and exemption steps and the same last group of deduction and cheque steps. Any
' exception is caught and shown in a message box rather than passed to the caller.
Partial Public Class CLS_DISENO : Implements I_FORMULARIO


#Region "Para Calculo PTU"

    ''' <summary>
    ''' The PTU chain starts with concept p_31 and always uses d_51x_REGLAMENTO_86_PTU_ for concept
    ''' 51, with no branching.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                 Implements I_FORMULARIO.ProcesarCalculoPTU

        Dim obj As CLS_DISENO
        Try
            'Primero se Procesa el Percepcion de PTU
            If mTRABAJADOR.CalcularNomina Then


                ' obj is only Me, so every call acts on this instance.
                obj = Me
                obj.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                obj.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else

                ' When CalcularNomina is false, no concept in the chain runs; only
                ' c_NO_CALCULADO_INCAPACITADO is called.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' Steps already run before the failure keep their results, and the caller is not told
            ' of the error.
            MessageBox.Show("CLS_DISENO.ProcesarCalculoPTU : " + ex.Message)
        End Try
    End Sub

#End Region

#Region "Para Periodos Especiales ISR sin .5%"

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

        Dim obj As CLS_DISENO
        'Primero se Procesa el Aguinaldo, Indemnización o Salario funciones 1.10 
        Try
            ' There is no Else here, so a worker with CalcularNomina false gets no processing at
            ' all on this path.
            If mTRABAJADOR.CalcularNomina Then
                obj = Me
                obj.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                obj.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The Reglamento of concept 29 picks the concept 51 routine: 80 and 86 each have a
                ' branch, and any other value leaves 51 uncalculated.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' Trim means " 99" also matches; any other table goes to d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then

                        ' Only the values 1, 2 and 3 are handled; any other setting runs no
                        ' concept 51 routine.
                        Select Case gPARAMS02.ISPTProyectaPeriodo ' ISPTProyectaPeriodo
                            Case 1
                                obj.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                obj.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                obj.d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select

                    Else

                        obj.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    obj.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' These closing steps run whatever the Reglamento, the same as at the end of the
                ' PTU chain.
                obj.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                obj.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try

    End Sub

#End Region

End Class
