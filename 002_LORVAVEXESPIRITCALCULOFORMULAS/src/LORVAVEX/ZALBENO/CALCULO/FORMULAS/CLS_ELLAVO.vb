' Runs the special-period payroll calculation for one worker within CLS_ELLAVO, which implements
' I_FORMULARIO. The routine checks the worker's CalcularNomina flag, then calls six calculation
' routines in a fixed sequence, passing each the same worker, period and concept collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.DAC
Imports LORVAVEX.ZALBENO.DAC.Data


Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_ELLAVO
    Implements FORMULAS.I_FORMULARIO


#Region "RUTINAS DE EJECUCIÓN EN CONCRETO"

    Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' A worker whose CalcularNomina is False leaves at once, so none of the routines below
            ' are called.
            If Not mTRABAJADOR.CalcularNomina Then Exit Sub
            With Me

                ''================================================================================================================================
                '' LLAMADA A LAS RUTINAS DE CALCULO
                ''================================================================================================================================ 
                ''        Rutinas estándar para la formula COI 
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As System.Exception
            ' An exception is shown in a message box prefixed with the method name and is not
            ' rethrown. The caller sees no error, and the routines after the failing one are
            ' skipped.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub


#End Region

End Class
End Namespace
