' Runs payroll concept routines for one worker in one period through two I_FORMULARIO entry
' points, one for PTU and one for special periods. Each entry point first checks the worker's
' CalcularNomina flag. When the flag is set, it calls a fixed sequence of routines in this partial
' class, all on the same mCONCEPTOS collection. Any exception is shown in a message box and not
' rethrown, so the caller carries on.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS

Imports LORVAVEX.ZALBENO.CONSOFT.LOGIC
Imports LORVAVEX.ZALBENO.CONSOFT.LOGIC.EXTENSIONS
Imports System.Windows.Forms


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_BAHIA

        Implements I_FORMULARIO
#Region "MODIFICADOS"

        Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
            Try

                If mTRABAJADOR.CalcularNomina Then

                    ' Each call sees mCONCEPTOS as the calls above it left it, so moving a call
                    ' changes its input.
                    With Me
                        .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End With
                Else
                    ' In a PTU run, unflagged workers still get this call.
                    c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

            Catch ex As Exception
                ' The error is swallowed after display, and the caller gets no signal of failure.
                MessageBox.Show("CLS_BAHIA.ProcesarCalculoPTU : " & ex.Message)
            End Try

        End Sub


        Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial

            Try

                ' With no Else branch, an unflagged worker gets no routine at all in a special
                ' period.
                If mTRABAJADOR.CalcularNomina Then

                    With Me

                        ' c_PERC_PERCEPCIONES_ runs first here, ahead of the exemption steps,
                        ' whereas the PTU sequence calls it after them.
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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
End Namespace
