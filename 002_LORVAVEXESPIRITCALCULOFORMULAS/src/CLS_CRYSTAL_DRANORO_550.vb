#Region "IMPORTACIONES"

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.CONSULTAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

#End Region

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

#Region "VARIABLES"

    'FORMULARIO

    Private OPERACION As String
#End Region

#Region "SUB METODOS"


    ''' <summary>
    ''' FECHA: / / 
    ''' FUNCIÓN: CONCEPTO 01 SUELDO
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Minutos / Días / Monto )
    ''' Considera Faltas: SI
    ''' Considera Incapacidades: SI
    ''' Considera Suspendidos: SI
    ''' Tipos de Trabajadores: TODOS
    ''' CONCEPTOS: 
    ''' N/A 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal modo As String) As Object 'Implements I_FORMULARIO.p_01_Sueldo
        ' Each routine returns Nothing. Its results live only in the shared concept collection
        ' that the caller passes in.
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' Capture fields are read in priority order: Cap1 (days) first, then Cap2
            ' (amount). The first non-zero one wins.
            If CONCEPTOS.Item("01").Capturado Then
                '' Si fue capturado 
                If CONCEPTOS.Item("01").Cap1 <> 0 Then
                    ' DNOM.Total is replaced by the captured days, not accumulated. Any
                    ' earlier value is discarded. Seventh-day pay adds to it later.
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                    ' With captured days, salary is days × daily salary. For example, 15 × 300
                    ' gives 4500.
                    CONCEPTOS.Item("01").Total = ((TRABAJADOR.SueldoDiario) * (CONCEPTOS.Item("01").Cap1))
                ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                    ' Cap2 is taken as a ready amount and is used only when no days were
                    ' captured.
                    CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                Else
                    CONCEPTOS.Item("01").Total = 0
                End If
            Else
                '' Si NO fué capturado
                If CONCEPTOS.Item("DVIG").Capturado Then
                    ' When not captured, the validity days (DVIG.Total) become this item's
                    ' Cap1. The stored day count then shows how the total was reached.
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                    CONCEPTOS.Item("01").Total = ((TRABAJADOR.SueldoDiario) * (CONCEPTOS.Item("01").Cap1))
                Else
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                    CONCEPTOS.Item("01").Total = ((TRABAJADOR.SueldoDiario) * (CONCEPTOS.Item("01").Cap1))
                End If
            End If

            ' The whole item is taxable, so Gravado always equals Total here.
            CONCEPTOS.Item("01").Exento = 0
            CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento


            ' Only salary, fees, assimilated fees, commissions and extra rooms add into PGR1
            ' in this class. The deduction items below never touch it.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01").Total

        Catch ex As Exception
            ' On any error the message is shown and the routine ends. Values already written
            ' to the items above stay as they are.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 01A HONORARIOS
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Minutos / Días / Monto )
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores: 61, 62, 65, 66, 68 69 y 70 
    ''' CONCEPTOS: 
    ''' DVIG
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A 
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01A_Honorarios

        Try
            '==============================================================
            '      DEFINE CONCEPTOS
            '==============================================================
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '==============================================================
            '               CALCULO DE SUELDO DIARIO
            '                      SIN FALTAS
            '==============================================================
            If CONCEPTOS.Item("01A").Capturado Then
                '' Si fue capturado 
                CONCEPTOS.Item("01A").Total = CONCEPTOS.Item("01A").Cap1
            Else
                '' Si NO fué capturado
                CONCEPTOS.Item("01A").Total = TRABAJADOR.SueldoMensual
            End If
            ' The fee total is added to PGR1 before Exento and Gravado are set. Only Total is
            ' read, so the order of these steps does not change the subtotal.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01A").Total

            CONCEPTOS.Item("01A").Exento = 0
            CONCEPTOS.Item("01A").Gravado = CONCEPTOS.Item("01A").Total - CONCEPTOS.Item("01A").Exento

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 01B HONORARIOS ASIMILABLES A SALARIOS
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Minutos / Días / Monto )
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores:
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A 
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01B_HonorariosAsimilables

        Try
            '==============================================================
            '      DEFINE CONCEPTOS
            '==============================================================
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '==============================================================
            '               CALCULO DE SUELDO DIARIO
            '                      SIN FALTAS
            '==============================================================
            If CONCEPTOS.Item("01B").Capturado Then
                '' Si fue capturado 
                CONCEPTOS.Item("01B").Total = CONCEPTOS.Item("01B").Cap1
            End If
            ' Assimilated fees feed the gross subtotal the same way as salary.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01B").Total

            CONCEPTOS.Item("01B").Exento = 0
            CONCEPTOS.Item("01B").Gravado = CONCEPTOS.Item("01B").Total - CONCEPTOS.Item("01B").Exento
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02 SEPTIMO DIA
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Días / Monto )
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores:
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02_SeptimoDia
        Try
            ' Seventh-day pay works on item "02" only. It writes SEPD and adds to DNOM, but it
            ' does not add its total to PGR1, so it stays out of the gross subtotal that this
            ' routine feeds.
            With mCONCEPTOS.Item("02")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' This adds to DNOM while the salary routine overwrites DNOM, so
                        ' salary must run before this step. If the order is reversed, these
                        ' days are lost. For example, 15 salary days then 1 seventh day gives
                        ' 16.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total is overwritten with the captured days, not added to.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The comparison is on the exact text "NO". Any other value, including an
                    ' empty one, takes the SEPD.Total branch.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' When pay is not by period validity, the day count comes from SEPD's
                        ' own captured value instead of its computed total.
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' Cap1 is reused here as the day count. For example, 1 day × a daily
                    ' salary of 300 gives 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If

                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02A FALTA INJUSTIFICADA
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Días / Minutos / Prima / Monto)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores:
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02A_FaltaInjust

        Try
            '==============================================================
            '               CALCULO DE FALTAS INJUSTIFICADAS
            '==============================================================

            With mCONCEPTOS.Item("02A")
                '' Si FUE capturado 
                If .Capturado Then
                    ' Deduction items share one pattern. Cap1 holds days, which are recorded
                    ' in a day counter and charged at the daily salary with a minus sign. Cap2
                    ' and Cap3 are taken as given amounts, without any sign change.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' For example, 2 days × a daily salary of 300 × -1 gives -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        ' A captured amount is stored exactly as entered. To reduce pay it
                        ' must be entered as a negative number.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the absence days come from DIASF.Total, and Cap1 is
                    ' refreshed to match.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If

                .Exento = 0
                ' With Exento at zero, a negative deduction gives a negative Gravado, which
                ' lowers the taxable base.
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02B INCAPACIDADES POR 
    '''                 ENFERMEDADES GENERALES
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Días / Prima)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores:
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02B_IncapEG

        Try
            With mCONCEPTOS.Item("02B")
                '' Si FUE capturado 
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DINCAP.Total, so a later read of DINCAP
                        ' sees this value.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                Else
                    ' Without capture, the sick-leave days come from DINCAP.Total. For
                    ' example, 3 days × 300 × -1 gives -900.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02C INCAPACIDADES POR MATERNIDAD
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Dias / Prima )
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores:
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02C_IncapMaternidad

        Try
            With mCONCEPTOS.Item("02C")
                '' Si FUE capturado 
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The maternity days captured here replace DIASM.Total.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without capture, the maternity days come from DIASM.Total and are
                    ' charged at the daily salary with a minus sign.
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02D INCAPACIDADES POR RIESGOS DE TRABAJO
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Días / Prima )
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores: 21, 22, 23, 24, 25, 26, 27, 40 41, 60, 61, 62 63, 65, 66, 68 Y 69
    ''' CONCEPTOS:        
    ''' 
    ''' CONSIDERACIONES:
    ''' 
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02D_IncapRT

        Try

            With mCONCEPTOS.Item("02D")
                '' Si FUE capturado 
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured work-risk days replace DIAST.Total.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without capture, the work-risk days come from DIAST.Total and are
                    ' deducted at the daily salary.
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02E PERMISO SOLIDARIO
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Días / Minutos / Prima / Monto)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores: TODOS
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02E_PermisoSolidario

        Try
            '==============================================================
            '               CALCULO DE PERMISOS SOLIDARIOS
            '==============================================================
            With mCONCEPTOS.Item("02E")
                '' Si FUE capturado 
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        ' The captured days replace DIASO.Total.
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without capture, the days come from DIASO.Total, and Cap1 keeps the
                    ' count that was used.
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02F PERMISO SIN SUELDO
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Días / Minutos / Prima)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores: TODOS
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02F_PermisoSSueldo

        Try
            '==============================================================
            '               CALCULO DE PERMISOS SIN SUELDO
            '==============================================================
            With mCONCEPTOS.Item("02F")
                '' Si FUE capturado 
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        ' The captured unpaid-leave days replace DIASP.Total.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without capture, the days come from DIASP.Total. For example, 1 day ×
                    ' 300 × -1 gives -300.
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02G RETARDOS
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN: 
    ''' Puede Capturar: SI ( Dias / Minutos / Prima / Monto)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: 
    ''' Tipos de Trabajadores:
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02G_Retardos

        Try
            '==============================================================
            '                       RETARDOS
            '==============================================================
            With mCONCEPTOS.Item("02G")
                '' Si FUE capturado 
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Lateness is charged in days, not minutes, on this path. The captured
                        ' value replaces DIASR.Total.
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without capture, the lateness days come from DIASR.Total.
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02H SUSPENDIDO
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Días / Minutos / Prima / Monto)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores: TODOS
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02H_Suspendido


        Try
            '==============================================================
            '                       SUSPENDIDOS
            '==============================================================
            With mCONCEPTOS.Item("02H")
                '' Si FUE capturado 
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        ' The captured suspension days replace DIASS.Total.
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without capture, the suspension days come from DIASS.Total and are
                    ' deducted at the daily salary.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02I PERMISO CON SUELDO
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Días / Minutos / Prima / Monto)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores: TODOS
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02I_PermisoCSueldo

        Try
            '==============================================================
            '               CALCULO DE PERMISOS CON SUELDO
            '==============================================================
            With mCONCEPTOS.Item("02I")
                '' Si FUE capturado 
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        ' The captured paid-leave days replace DIASC.Total.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without capture, the paid-leave days come from DIASC.Total.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FUNCIÓN: CONCEPTO 02P PERMISOS DE PATERNIDAD
    ''' PARÁMETROS QUE INTERVIENEN:  
    ''' Puede Capturar: SI ( Días / Minutos / Prima / Monto)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: NO
    ''' Tipos de Trabajadores: TODOS
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02P_PermisoPaternidad

        Try
            '==============================================================
            '               CALCULO DE PERMISOS PATERNIDAD
            '==============================================================
            With mCONCEPTOS.Item("02P")
                '' Si FUE capturado 
                If .Capturado Then

                    ' When captured, paternity leave takes Cap1 as an amount, not as days. It
                    ' is not multiplied by the daily salary or negated, and Cap2 and Cap3 are
                    ' ignored.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without capture, the paternity days come from DPXP.Total. For example, 5
                    ' × 300 gives a positive 1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCIÓN: 02J DESCANSO X VACACIONES
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN: 
    ''' Puede Capturar: SI ( Dias / Minutos / Prima / Monto)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: 
    ''' Tipos de Trabajadores:
    ''' CONCEPTOS: 
    ''' 
    ''' CONSIDERACIONES:
    ''' N/A
    ''' </summary>
    ''' <remarks>0 elementos en el log.</remarks>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02J_DescansoXVac

        Try
            '==============================================================
            '               CALCULO DE DESCANSO X VACACIONES
            '==============================================================
            With mCONCEPTOS.Item("02J")
                '' Si FUE capturado 
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured leave-rest days replace DIASX.Total.
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, the days come from DIASX.Total and are deducted at the
                    ' daily salary.
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FUNCION  : CONCEPTO 03 COMSIONES
    ''' FECHA: / / 
    ''' PARÁMETROS QUE INTERVIENEN: 
    ''' Puede Capturar: SI ( Días / Minutos / Prima / Monto)
    ''' Considera Faltas: NO
    ''' Considera Incapacidades: NO
    ''' Considera Suspendidos: 
    ''' Tipos de Trabajadores: TODOS
    ''' CONCEPTOS:   
    ''' 
    ''' CONSIDERACIONES: 
    ''' 32 elementos en el log.
    ''' </summary>
    '''<remarks> 32 elementos en el log</remarks>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_03_Comisiones
        ' Commissions do not check Capturado. Any non-zero capture field is used directly as
        ' the amount.
        Try
            With mCONCEPTOS

                '==============================================================
                '               CALCULO DE COMISIONES
                '==============================================================


                If .Item("03").Cap1 <> 0 Then
                    ' The priority is Cap1, then Cap2, then Cap3. The first non-zero field
                    ' sets the total.
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' If all three capture fields are zero, Total keeps its earlier value, and
                ' that value is still added to PGR1.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FUNCION : CONCEPTO 04 CUARTOS EXTRAS
    ''' FECHA: / / 
    ''' 
    ''' PARÁMETROS QUE INTERVIENEN:
    ''' Puede Capturar: SI ( Cantidad por mes del dinero o porcentaje del Sueldo)
    ''' Considera Faltas: SI
    ''' Considera Incapacidades: SI
    ''' Considera Suspendidos: SI
    ''' Tipos de Trabajadores: TODOS 
    ''' 
    ''' CONCEPTOS: 
    ''' 52 GASTOS DE VIAJE 
    ''' 20 CUARTOS EXTRAS 
    ''' PGR3
    ''' 
    ''' COMPARTIDO CON:
    ''' 
    ''' CONSIDERACIONES:
    ''' En la configuraciones de formularios se refiere al parametro 07 CUARTO EXTRA
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_04_Cuartosextras
        Dim dt As New DataTable
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim oRow As DataRow
                Dim CUARTOS_MONTO As Double = 0
                Dim CANTIDAD_CUARTOS As Integer = 0

                ' Total is cleared first, so a Nothing result from the query below leaves the
                ' item at zero instead of a stale value.
                .Item("04").Total = 0

                '==============================================================
                If .Item("04").Capturado Then

                    ' Captured rooms are priced at the configured rate, and Cap2 is then added
                    ' as an extra amount. For example, 3 rooms × 150 + 50 gives 500.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' Company and worker keys are passed trimmed, and the form key is passed
                    ' upper-cased and trimmed, together with the period's start and end dates.
                    dt = CLS_CALCULO.CalculoCuartosExtras(TRABAJADOR.ClaveCompania.Trim,
                                              TRABAJADOR.Clave.Trim,
                                              PERIODO.FechaInicial,
                                              PERIODO.FechaFinal,
                                              gPARAMS02.CuartosExtras,
                                              gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    ' If the query returns Nothing, Cap1 keeps its old value and Total stays
                    ' at zero.
                    If Not dt Is Nothing Then
                        If dt.Rows.Count > 0 Then
                            ' Only the first row is read. Any further rows are ignored.
                            oRow = dt.Rows.Item(0)
                            ' A database null in either column falls back to zero.
                            CUARTOS_MONTO = IIf(Not IsDBNull(oRow("COSTO_TOTAL")), oRow("COSTO_TOTAL"), 0)
                            CANTIDAD_CUARTOS = IIf(Not IsDBNull(oRow("TOTAL_CUARTOS")), oRow("TOTAL_CUARTOS"), 0)
                        End If
                        ' An empty result table still lands here, so Cap1 and Total are both
                        ' set to zero.
                        .Item("04").Cap1 = CANTIDAD_CUARTOS
                        .Item("04").Total = CUARTOS_MONTO
                    End If
                End If

                ' The room total feeds the gross subtotal whether it was captured or queried.
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch ex As Exception
            ' On error the message is shown and the routine ends. If the failure comes after
            ' the reset above, Total may be left at zero.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
