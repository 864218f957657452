' Implements I_FORMULARIO's calculation entry points for one worker and period: Fondo de Ahorro,
' PTU and a special period, plus two public subs outside the interface. Each one first checks
' mTRABAJADOR.CalcularNomina and then calls a fixed series of concept routines. Every routine in a
' series gets the same mTRABAJADOR, mPERIODO and mCONCEPTOS arguments. Each series ends with
' routines such as c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA_ after the ones that come
' before them. Any exception is caught and shown in a MessageBox, so each call returns to its
' caller normally.
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Procesa el calculo del Fondo de Ahorro
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                    Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' An exception in any step skips all remaining steps of the series, and the caller gets no
        ' sign of the failure beyond the message box.
        Try
            ' When CalcularNomina is False, this path runs no routine at all for the worker. PTU
            ' handles that case through its Else branch instead.
            If mTRABAJADOR.CalcularNomina Then

                ' Only the two routines for the worker and company parts get mANUALES, mSALDOS and
                ' mHORAsEXTRAS. The steps after them get only worker, period and concepts.
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The message is prefixed with the class and method name so the failing calculation
            ' can be identified.
            MessageBox.Show("CLS_OBMEVAN.ProcesarCalculoFondoAhorro : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Procesa el calculo de PTU
    ''' </summary>
    Public Sub ProcesarCalculoPTU( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then

                ' c_DPTU_DIAS_PTU_ runs before p_31_PTU_PAGO_ in this series.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This series has no c_PGR1_PERCEPCION_GRAVADA_ step. d_51x_REGLAMENTO_86_PTU_ and
                ' d_55_PENSION_ALIMENTICIA_ run between the exemptions step and
                ' c_DEDU_DEDUCCIONES_.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ appears only in this path and runs after
                ' c_CHEQ_NOMINA_ELECTRONICA_.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers with CalcularNomina False still go through a routine here, unlike the
                ' other entry points.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_OBMEVAN.ProcesarCalculoPTU : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Procesa el calculo de un periodo especial
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then

                ' The literal "N" is passed as the last argument of fnAplicaPercepciones. It runs
                ' before the p_10B, p_11B and p_18A routines.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                p_10B_HorasDobles_SemanaAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_11B_HorasTriples_SemanaAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_18A_DESCANSOTRABAJADOANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Se realizan los cálculos de ISPT siempre y cuando el trabajador no sea asimilado a salario
                If mCONCEPTOS("29").Reglamento = 80 Then d_51_ISPTsinSUBS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' If concept "29" has a Reglamento other than 80, d_51_ISPTsinSUBS_ is skipped and
                ' deductions are computed without it.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' Unlike the first two entry points, this message carries only the method name.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Procesa el calculo de Contingencia
    ''' </summary>
    Public Sub ProcesarCalculoContingencia( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
                'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            ' Its Implements clause is commented out, so this sub is reached only through the
            ' class itself, not through I_FORMULARIO.
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " + ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
                'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            ' Like ProcesarCalculoContingencia, this sub implements no I_FORMULARIO member and is
            ' reached only through the class.
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + ex.Message)
        End Try
    End Sub


End Class
