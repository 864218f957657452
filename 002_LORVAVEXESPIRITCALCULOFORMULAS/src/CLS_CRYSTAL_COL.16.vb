' Runs payroll concept calculations for one worker in one period. Each public routine checks the
' worker's CalcularNomina flag, then calls a fixed sequence of concept routines, passing every one
' of them the same mCONCEPTOS collection. Two of the routines fulfil I_FORMULARIO: one for PTU
' payments and one for special periods. Any exception stops the remaining steps and is shown in a
' message box rather than rethrown.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.LOGICA
Imports Procnasa
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.PortableFunctions

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

    ''' <summary>
    ''' In the PTU sequence, c_DPTU_DIAS_PTU_ is called before the payment step p_31_PTU_PAGO_. The
    ''' perception and deduction totals are called only after the items that precede them.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then


                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The PTU path always calls d_51x_REGLAMENTO_86_PTU_ for tax, with no branch on
                ' Reglamento as in the special-period routine.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers with CalcularNomina off still get c_NO_CALCULADO_INCAPACITADO here,
                ' whereas the other routines call nothing for them.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tax step is chosen by concept "29"'s Reglamento. A value of 80 goes to ISPT
                ' and 86 to d_51x_REGLAMENTO_86_. Any other value skips tax, but alimony and the
                ' totals still run.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    ' With a table code of "99", the ISPT variant comes from
                    ' gPARAMS02.ISPTProyectaPeriodo. A setting other than 1, 2 or 3 runs no ISPT
                    ' call. For example, setting 3 calls d_51_ISPT_ProyectaSUBSMen with "N" as its
                    ' last argument.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then

                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else

                        ' Any other table code calls d_51_ISPT_SegunTabla, which is not given
                        ' mANUALES.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Implements clause is commented out, so this routine is reached only through the class,
    ''' not through I_FORMULARIO. Its If block calls no concept routine.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Has the same shape as ProcesarCalculoContingencia and is likewise not bound to I_FORMULARIO.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub


End Class
