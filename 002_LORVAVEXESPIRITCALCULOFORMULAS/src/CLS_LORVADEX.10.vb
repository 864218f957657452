' Runs the special-period payroll calculation for one worker by calling a fixed sequence of
' CLS_LORVADEX calculation methods, each given the same worker, period and concept collection. Any
' exception raised in that sequence is shown in a message box rather than passed back to the
' caller.
Option Strict Off
Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONSTANTES.SueldoBasico
Imports LORVAVEX.ESPIRIT.CONSTANTES.Categoria_Concepto
Imports LORVAVEX.ESPIRIT.CONSTANTES.Estatus

Partial Public Class CLS_LORVADEX : Implements I_FORMULARIO
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            ' If the worker's CalcularNomina flag is False, nothing is calculated and mCONCEPTOS
            ' is left untouched.
            If mTRABAJADOR.CalcularNomina Then
#Region "01 REMONERACION_VARIABLE A PERIODO ESPECIAL"
                ' The steps run strictly in this order against the same mCONCEPTOS collection, so
                ' moving a call changes what state each later step receives.
                Me.p_28_REMONERACION_VARIABLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CTOS PARA CALCULO PERIOIDO REGULAR
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

#End Region
            End If

        Catch ex As Exception
            ' Once the message is closed the method returns normally, so the caller gets no signal
            ' that the calculation stopped partway and every step after the failing one stays
            ' unrun.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
End Class
