' Runs the payroll calculation for one worker under several period types, each a fixed sequence of
' concept routines. Each public procedure first checks the worker's CalcularNomina flag, then
' calls the routines in order on the shared concept collection. Order matters because later totals
' (perceptions, exemptions, taxable base, deductions, net payment) are built from results written
' by the earlier steps. Any exception is caught and shown in a message box tagged with the
' procedure name, so the remaining steps are skipped for that worker and the error does not reach
' the caller.
Option Explicit On
Imports System.Math
Imports System.Data.SqlClient
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

#Region "Calcular PTU"

    ''' <summary>
    ''' Profit-sharing run. The days step comes before the payment step because the payment is
    ''' spread over those days. Totals, exemptions, regulation 86 tax, alimony, deductions and net
    ''' follow. The balances, overtime and annual collections are received but passed to no step.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try
            ' Only this procedure has an Else branch. A worker whose flag is off gets
            ' c_NO_CALCULADO_INCAPACITADO here, while the other procedures do nothing for such a
            ' worker.
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)         'CAMBIO 30 diario
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           'Reparte el monto capturado ENTRE DIAS CONTABLES

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     'WD * Importe
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'Sin Saldar p/ PTU
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'ISPT p/ PTU
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Sin Saldar p/ PTU
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'Sin Saldar p/ PTU
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Swallows the exception after showing it, so concepts already written by earlier
            ' steps stay in the collection.
            MessageBox.Show("CLS_RENBERO_CV.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

#End Region

#Region "Calcula Periodo Especial"

    ''' <summary>
    ''' Special period run. Commissions, CCT compensation and bonus are computed first because the
    ''' perception, exemption and taxable totals that follow sum them.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then

                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Exentos / Gravados PROPORCIONALES
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The Reglamento value stored on concept "29" decides whether the regulation 86
                ' withholding runs. When it does, it runs before the regular tax step.
                If (mCONCEPTOS.Item("29").Reglamento = 86) Then d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'MANDAMIENTO judicial
                ' A trimmed table code of "99" defers to the global ISPTProyectaPeriodo setting: 1
                ' is the plain calculation, 2 projects the period, and 3 projects with monthly
                ' subsidy, passing "N". Any other setting value runs no ISPT step. Any other table
                ' code uses the tables in force at the date.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Tablas vigentes a la Fecha : ADMIN > TABLAS  
                End If

                ' Specific deductions run after the tax and before the deduction total, so that
                ' total includes them; the net and the two percent step come last.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial: " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Calcula Nomina Contingencia"

    ''' <summary>
    ''' Checks the flag but calls no calculation step. Its Implements clause is commented out, so it
    ''' is reachable only as a public method.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub

#End Region

#Region "Calcular Mega"

    ''' <summary>
    ''' Same shape as the contingency procedure: no steps run, and it has no Implements clause.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
