' Sequences the per-worker calculation steps for the I_FORMULARIO runs ProcesarCalculoFondoAhorro,
' ProcesarCalculoPTU and ProcesarCalculoPeriodoEspecial, and adds two more entry points that run
' no steps. Each run first checks mTRABAJADOR.CalcularNomina and, when it is True, calls a fixed
' series of routines. Every routine gets the same worker, period and concept collection, and some
' also get the annual concepts, balances and overtime collections. The series follows one pattern:
' p_ steps, then c_ routines with any d_ steps placed among them, ending with
' c_CHEQ_NOMINA_ELECTRONICA_ and, in two runs, c_DOS_POR_CIENTO_SN_. Each entry point catches its
' own errors and shows them in a message box instead of raising them.
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System


Partial Public Class CLS_CRYSTAL_VTA_CV
  Implements I_FORMULARIO

#Region "==================================================================================================================== CALCULOS ESTANDARES"

  ''' <summary>
  ''' Runs steps 44 and 44A, which take all six inputs, and after them only c_ routines. No d_ step
  ''' is called, so c_DEDU_DEDUCCIONES_ follows the second c_PERC_PERCEPCIONES_ directly. The
  ''' six-argument callees take mANUALES before mSALDOS, the reverse of this method's own parameter
  ''' order, so keep that argument order when adding steps.
  ''' </summary>
  Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

    ' An exception from any step ends the run at that step. Later steps are skipped, the message
    ' box appears, and the Sub returns normally, so the caller gets no signal that the worker's
    ' calculation stopped partway.
    Try
      '-----------------------------------------------------------------------------------------------------------------------------
      'verifica si el trabajador es posible calcular nomina
      If (mTRABAJADOR.CalcularNomina = True) Then
        '---------------------------------------------------------------------------------------------------------------------------
        p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        ' 44A is called after 44 with an identical argument list, so both see the same six inputs
        ' in the same order.
        p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        '---------------------------------------------------------------------------------------------------------------------------
        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' c_PERC_PERCEPCIONES_ runs twice in this method, once before c_EXEN_EXENTOS_NOMINA_ and
        ' again after c_PGR1_PERCEPCION_GRAVADA_, each time with the same three arguments.
        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        ' c_PGR1_PERCEPCION_GRAVADA_ appears here and in ProcesarCalculoPeriodoEspecial but not in
        ' ProcesarCalculoPTU.
        c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '********************************************************************************************************************************************************************
        c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '********************************************************************************************************************************************************************
      End If
      '-----------------------------------------------------------------------------------------------------------------------------
    Catch ex As Exception
      ' Only ex.Message is shown, prefixed with the class and method name; nothing is logged or
      ' rethrown, and a modal box appears once for each failing worker.
      MessageBox.Show("CLS_CRYSTAL_VTA_CV.ProcesarCalculoFondoAhorro : " & ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' This run is the only one of the three that also acts when CalcularNomina is False (see the
  ''' Else branch). Steps DPTU and 31 take three arguments, while 08A takes all six. No ISPT step
  ''' and no c_PGR1_ step is called. d_51x_REGLAMENTO_86_PTU_ runs unconditionally, without the
  ''' concept "29" check that ProcesarCalculoPeriodoEspecial uses.
  ''' </summary>
  Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

    ' The steps run in the written order: p_ steps, then percepciones and exentos totals, then the
    ' d_ deductions, then c_DEDU_DEDUCCIONES_, and the check and two-percent routines last.
    Try
      '-----------------------------------------------------------------------------------------------------------------------------
      If (mTRABAJADOR.CalcularNomina = True) Then
        '---------------------------------------------------------------------------------------------------------------------------
        c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '---------------------------------------------------------------------------------------------------------------------------
        p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        'Compensación Neta de un CCT. 08A
        p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        '---------------------------------------------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------------------------------------
        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '------------------------------------------------------------------------------------------------------------------------
        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '********************************************************************************************************************************************************************
        c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '********************************************************************************************************************************************************************
        c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      Else
        ' Workers with CalcularNomina False still get this single call here. The other two runs do
        ' nothing for such workers.
        c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      End If
      '-----------------------------------------------------------------------------------------------------------------------------
    Catch ex As Exception
      ' Like the other handlers, this one shows the message and returns, so the rest of the PTU
      ' sequence for this worker is skipped after a failure.
      MessageBox.Show("CLS_CRYSTAL_VTA_CV.ProcesarCalculoPTU : " & ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Runs p_ steps 03, 08A and 29 first, then the perception totals, then one ISPT variant, then
  ''' deductions 55, 68, 68A and 72 before the closing c_ routines. Steps 03 and 08A take all six
  ''' inputs; the rest take three, or four for the ISPT variants.
  ''' </summary>
  Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
    ' A failed lookup or step anywhere below lands in this handler and skips every later step,
    ' including the ISPT and deduction routines.
    Try
      '-----------------------------------------------------------------------------------------------------------------------------
      If (mTRABAJADOR.CalcularNomina = True) Then
        '---------------------------------------------------------------------------------------------------------------------------
        'Comisiones. 03
        p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        '-------------------------------------------------------------------------------------------------------------------------
        'Compensación Neta de un CCT. 08A
        p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
        '---------------------------------------------------------------------------------------------------------------------------
        p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '------------------------------------------------------------------------------------------------------------------------
        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        If (mCONCEPTOS.Item("29").Reglamento = 86) Then
          ' Runs only when the concept stored under key "29" has Reglamento equal to 86. For
          ' example, Reglamento 85 skips it. If the "29" lookup throws, the Catch ends the whole
          ' run.
          d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If
        '------------------------------------------------------------------------------------------------------------------------
        If (mPERIODO.Tabla_Ispt.Trim = "99") Then
          '
          Select Case gPARAMS02.ISPTProyectaPeriodo
            ' This Select is reached only when Tabla_Ispt, after Trim, equals "99"; for example, "
            ' 99 " qualifies. gPARAMS02.ISPTProyectaPeriodo picks one of three variants. Any value
            ' other than 1, 2 or 3 runs no ISPT step at all, and the run moves straight on to
            ' d_55_.
            Case 1
              d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' Variant 2 takes the same four arguments as variant 1.
            Case 2
              d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' Variant 3 is the only one with a fifth argument, passed here as the literal "N".
            Case 3
              d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
          End Select
          '
        Else
          ' Used for every trimmed Tabla_Ispt other than "99", so gPARAMS02.ISPTProyectaPeriodo is
          ' not consulted on this path.
          d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        End If
        '------------------------------------------------------------------------------------------------------------------------
        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '------------------------------------------------------------------------------------------------------------------------
        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------------------
        c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '********************************************************************************************************************************************************************
        c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        '********************************************************************************************************************************************************************
        c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      End If
      '-----------------------------------------------------------------------------------------------------------------------------
    Catch ex As Exception
      ' Unlike the handlers above, this message has no class-name prefix.
      MessageBox.Show("ProcesarCalculoPeriodoEspecial: " & ex.Message)
    End Try

  End Sub

  '### NO SE EJECUTAN ESTAS FUNCIONALIDADES 
  '#########################################
  Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia

    ' This method has no Implements clause, so I_FORMULARIO calls do not reach it. Whether
    ' CalcularNomina is True or False, it calls no calculation step.
    Try
      ''-----------------------------------------------------------------------------------------------
      If (mTRABAJADOR.CalcularNomina = True) Then
        'En cada proyeccto se desafrolla el cálculo predeterminado y puedes hacer los cambios necesarios para este cliente.

      End If
      ''-----------------------------------------------------------------------------------------------
    Catch ex As Exception
      ' The Try holds only the CalcularNomina read, so this handler runs only if that read throws,
      ' for example with a NullReferenceException when mTRABAJADOR is Nothing.
      MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Like ProcesarCalculoContingencia, this method has no Implements clause and calls no
  ''' calculation step in either branch.
  ''' </summary>
  Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2

    ' Only the mTRABAJADOR.CalcularNomina property read inside this Try can raise an exception.
    Try
      ''-----------------------------------------------------------------------------------------------
      If (mTRABAJADOR.CalcularNomina = True) Then
        'En cada proyeccto se desafrolla el cálculo predeterminado y puedes hacer los cambios necesarios para este cliente.

      End If
      ''-----------------------------------------------------------------------------------------------
    Catch ex As Exception
      ' Reached only when that read throws, for example when mTRABAJADOR is Nothing. The message
      ' then appears and the Sub returns normally.
      MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
    End Try

  End Sub

#End Region


End Class
