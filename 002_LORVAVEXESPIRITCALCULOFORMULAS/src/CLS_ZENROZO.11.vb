' Runs the special-period payroll calculation for one worker, calling the class's concept routines
' in a fixed order. It computes other perceptions and the perception, exempt and taxable totals
' first, then the income tax by regulation and table. Alimony, deductions, the electronic payroll
' check and a final percentage routine follow. Any exception is shown to the user and swallowed.
#Region "Imports"

Imports Minetra.Inifile
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Windows.Forms

#End Region

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO


#Region "Metodos"


    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial


        Try

            ' Workers whose CalcularNomina is not True get no concepts computed, and the sub
            ' returns without changes.
            If mTRABAJADOR.CalcularNomina = True Then

                ' Concept 29 is computed first, and its Reglamento value later picks the tax
                ' route.
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CALCULO EXENTO GRAVADO
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Reglamento 80 uses the table-based tax paths and 86 uses the regulation-86
                ' routine. Any other value computes no concept-51 tax. A missing concept 29 throws
                ' and lands in the catch.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then
                    ' The code is trimmed, so padded "99" also matches. The global
                    ' ISPTProyectaPeriodo then picks the routine, and values other than 1, 2 or 3
                    ' skip tax.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    'Reglamento LISR 86
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If


                ' This step and those after it run whether or not any tax branch matched.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'cubre la cuota de FeNaSTRADE 
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The error is only displayed, not rethrown, so the remaining steps for this worker
            ' are skipped and the caller continues.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub


#End Region


End Class
