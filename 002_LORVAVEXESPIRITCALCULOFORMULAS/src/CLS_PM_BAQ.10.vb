' Runs one worker's special-period payroll calculation by calling a fixed sequence of formula
' routines that all share the same concept collection. The only active path runs when the worker
' is flagged for payroll calculation. The tax step is chosen by the Reglamento of concept "29", by
' the period's tax table and by the global setting gPARAMS02.ISPTProyectaPeriodo. The contingency
' and Especial2 entry points check the same flag but then do nothing. Each entry point catches any
' exception, shows it in a message box and returns without rethrowing.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CLS_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CLS_CONCEPTOCOLLECTION
Imports LORVAVEX.ESPIRIT.CLS_CONCEPTOS_HISTORICO
Imports LORVAVEX.ESPIRIT.CLS_SALDO
Imports LORVAVEX.ESPIRIT.CLS_SALDOCOLLECTION
Imports LORVAVEX.ESPIRIT.CLS_PERIODO
Imports LORVAVEX.ESPIRIT.CLS_TRABAJADOR
Imports LORVAVEX.ESPIRIT.CLS_TIEMPoEXTRA
Imports LORVAVEX.ESPIRIT.CLS_TIEMPoEXTRACOLLECTION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.FUNCIONES

Partial Public Class CLS_PM_BAQ
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
    ''' <summary>
    ''' The only method here bound to I_FORMULARIO. The steps run in the written order, and each
    ''' receives the same mCONCEPTOS, so any value a routine leaves in the collection is visible to
    ''' the routines called after it.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            '-------------------------------------VARIABLES---------------------------------------------------------

            '------------------------------------CALCULOS-----------------------------------------------------------
            If mTRABAJADOR.CalcularNomina Then    'CAMPO DE ACTIVO O NO PARA CACULO DE NOMINA
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS("29").Reglamento = 80 Then         'REGLAMENTO "80"  nuevos impuestos 
                    ' Trim lets a padded table code such as " 99 " match.
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        ' Only the values 1, 2 and 3 select a routine. Any other value runs no tax
                        ' routine for this period. Case 3 also passes the flag "N".
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Used for every table code except "99".
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then   'REGLAMENTO "86" 
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' Catches the error for this worker only. Steps after the failing one are skipped, and
            ' the caller gets no signal beyond the message box.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns without changing anything, whether or not CalcularNomina is set. It is not bound to
    ''' the interface.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoContingencia
        Try
            '-------------------------------------VARIABLES---------------------------------------------------------

            '------------------------------------CALCULOS-----------------------------------------------------------
            If mTRABAJADOR.CalcularNomina Then    'CAMPO DE ACTIVO O NO PARA CACULO DE NOMINA
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Behaves like ProcesarCalculoContingencia: no calculation runs, and only an exception raised
    ''' while reading CalcularNomina would reach the message box.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            '-------------------------------------VARIABLES---------------------------------------------------------

            '------------------------------------CALCULOS-----------------------------------------------------------
            If mTRABAJADOR.CalcularNomina Then    'CAMPO DE ACTIVO O NO PARA CACULO DE NOMINA
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
