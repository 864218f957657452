' Three I_FORMULARIO entry points, one each for the savings fund, PTU and special periods, run a
' fixed chain of concept routines for one worker. Each chain only runs when the worker's
' CalcularNomina flag is true. Every routine in a chain works on the same mCONCEPTOS collection,
' in the order the calls appear. Any exception ends the chain and is shown in a message box
' instead of being rethrown.
Imports System.Data.SqlClient

Imports Nomipaq.Logica2
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.CORE.NOMIPAQ.LOGIC
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.REPORTES

Imports System.Math
Imports System.Runtime.InteropServices.Marshal

Partial Public Class CLS_VELNOTRO
 Implements I_FORMULARIO

#Region " PROCESAR NOMINA                  "
''' <summary>
''' mSALDOS and mHORAsEXTRAS are passed only to the two fund-return routines. The remaining steps
''' get just the worker, the period and the concepts.
''' </summary>
Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
 Try
  If mTRABAJADOR.CalcularNomina Then
   With Me
    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    ' c_PERC_PERCEPCIONES_ runs a second time here, after the exempt and taxable steps.
    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   End With
  End If
 Catch ex As Exception
  ' The error is swallowed after the message is shown, so the caller goes on as if the calculation
  ' had finished.
  MessageBox.Show("CLS_VELNOTRO.ProcesarCalculoFondoAhorro : " & ex.Message)
 End Try
End Sub
''' <summary>
''' Unlike the fund chain, a worker with CalcularNomina false is not skipped silently. It is routed
''' to c_NO_CALCULADO_INCAPACITADO.
''' </summary>
Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
 Try
  If mTRABAJADOR.CalcularNomina Then
   With Me
    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    ' The deduction routines run between the exempt steps and the deduction total, so
    ' c_DEDU_DEDUCCIONES_ comes after them.
    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   End With
  Else
   c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
  End If
 Catch ex As Exception
  MessageBox.Show("CLS_VELNOTRO.ProcesarCalculoPTU : " & ex.Message)
 End Try
End Sub
Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
 Try
  If mTRABAJADOR.CalcularNomina Then
   With Me
    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    ' The Reglamento of concept "29" picks the tax route. A value of 80 takes the ISPT branch and
    ' 86 takes d_51x_REGLAMENTO_86_. Any other value skips tax and goes straight to the pension
    ' step. Concept "29" must be present in mCONCEPTOS.
    If mCONCEPTOS("29").Reglamento = 80 Then
     ' Tabla_Ispt is trimmed before the check, so " 99 " also selects the parameter-driven branch.
     If mPERIODO.Tabla_Ispt.Trim = "99" Then
      ' Only the values 1, 2 and 3 call a routine. Any other value leaves concept 51 uncalculated.
      Select Case gPARAMS02.ISPTProyectaPeriodo
       Case 1 : .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'CALCULO DE ISPT 51
       Case 2 : .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'CALCULO PROYECTADO DE ISPT 51
       Case 3 : .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'CALCULO SUBSIDIO AL EMPLEO
      End Select
     Else
      .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
     End If
    ElseIf mCONCEPTOS("29").Reglamento = 86 Then
     .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    End If
    ' The pension deduction is computed after whichever tax route was taken.
    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
   End With
  End If
 Catch ex As Exception
  MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
 End Try
End Sub
#End Region

End Class
