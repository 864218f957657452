' Runs three non-ordinary payroll calculations for one worker through the I_FORMULARIO interface:
' a savings-fund return, a PTU payment and a special-period bonus under concept 29. Each run works
' only when the worker's CalcularNomina flag is set. It calls the concept steps in a fixed order
' and then the totals routines, which come after the steps they total. The concept collection
' passed in is the state that every step shares. Any exception stops the remaining steps and is
' shown in a message box rather than rethrown, so concepts already written stay as they are.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' When CalcularNomina is false this run computes nothing, whereas the PTU run sends such
    ''' workers to c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    ' The worker share is returned before the company share, and both run before
                    ' p_44Z, which gets only the worker, period and concepts and so works from
                    ' what these two left in mCONCEPTOS.
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Perceptions are totalled a second time, after the exempt, deductible and
                    ' taxable-perception steps, so the value left is the one computed just before
                    ' deductions are totalled.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_IXNOMEX.ProcesarCalculoFondoAhorro : " + ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' No step of this run receives the saldos, overtime or annual collections.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then


                With Me


                    '2)	Cálculo de Gratificación (Bono) o PTU Concepto 31. 
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '4) Totales preliminares del período.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '7)	Cálculo del ISPT: Establecido por Reglamento 86 para el concepto 31.
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '6. Cálculo de la Pensión Alimenticia
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '8) Totales preliminares padrón.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            Else

                ' Workers whose CalcularNomina flag is off go through this routine instead of
                ' being skipped.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception

            MessageBox.Show("CLS_IXNOMEX.ProcesarCalculoPTU : " + ex.Message)

        End Try


    End Sub
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial


        Try


            If mTRABAJADOR.CalcularNomina Then

                With Me

                    '2)	Cálculo de Gratificación (Bono) Concepto 29. 
                    .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '4) Totales preliminares del período.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    '7)	Cálculo del ISPT según el reglamento del concepto 29 (80 u 86).
                    If mCONCEPTOS("29").Reglamento = 80 Then

                        ' When the trimmed table code is "99", the global ISPTProyectaPeriodo
                        ' setting picks the method. A setting other than 1, 2 or 3 leaves tax
                        ' uncomputed. Every other table code goes to d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then

                            Select Case gPARAMS02.ISPTProyectaPeriodo

                                Case 1
                                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            End Select

                        Else

                            .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                    ElseIf mCONCEPTOS("29").Reglamento = 86 Then

                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If


                    '6. Cálculo de la Pensión Alimenticia
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '8) Totales preliminares padrón.
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With

            End If

        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)

        End Try


    End Sub

End Class
