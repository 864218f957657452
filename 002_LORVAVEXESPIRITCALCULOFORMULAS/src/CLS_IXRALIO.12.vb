' Runs the special-period payroll calculation for one worker by calling six calculation routines
' of this class in a fixed order. Each routine gets the same worker, period and concept
' collection.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.TABLAS
Imports LORVAVEX.TOOLS
Imports LORVAVEX.ESPIRIT.CALCULO.DATAACCESS
Imports LORVAVEX.ESPIRIT.SEGURIDAD
Imports System.Data.SqlClient


Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO
#Region "Periodo Nomina Especial"
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' A worker whose CalcularNomina flag is false is skipped, and nothing is calculated
            ' for them.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' If any call throws, the calls after it do not run.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            ' Errors are shown in a message box headed by the method name and not rethrown, so the
            ' caller carries on.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
