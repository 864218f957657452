' Computes the amounts of payroll concepts for one worker and period, as a partial class
' implementing I_FORMULARIO. Each function looks up its concept by code in mCONCEPTOS and picks
' the source of the amount: values captured by hand (Cap1 as days or units, Cap2 or Cap3 as
' amounts), or a day count held in a companion concept and multiplied by the worker's
' SueldoDiario. Every function ends by setting Exento to 0 and Gravado to Total. Some functions
' also add Total into the shared "PGR1" accumulator. Companion concepts are shared state:
' p_01_Sueldo assigns "DNOM" and p_02_SeptimoDia adds to it, so their call order matters. No
' function assigns a return value, so each returns Nothing, and errors are shown in a message box
' rather than rethrown.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

#Region "Percepciones"
    Private OPERACION As String

#Region "SUELDOS"

    ''' <summary>
    ''' Sets concept "01" from one of three sources. If "01" was captured, Cap1 is a day count
    ''' multiplied by SueldoDiario; for example 6 days at 300 gives 1800, and "DNOM" is set to 6.
    ''' Otherwise Cap2 is taken as the amount. If "01" was not captured, the day count comes from
    ''' "DVIG".Total. When the validity check passes and modo is "N", the worker's vig_sueldo_diario
    ''' becomes the amount instead. The result is then added to "PGR1".
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                       ByVal modo As String) As Object

        Try
            Dim efectoTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim efectoConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim efectoPeriodo As CLS_PERIODO = mPERIODO

            ' A captured non-zero Cap1 takes priority over Cap2. If both are zero, the total is 0.
            If efectoConceptos("01").Capturado Then
                If efectoConceptos("01").Cap1 <> 0 Then
                    ' "DNOM" is assigned here, not added to, so it restarts the day count.
                    ' p_02_SeptimoDia later adds its own days with +=, which means this function
                    ' must run first, or those added days are lost.
                    efectoConceptos("DNOM").Total = efectoConceptos("01").Cap1
                    efectoConceptos("01").Total = (efectoTrabajador.SueldoDiario * efectoConceptos("01").Cap1)
                Else
                    If efectoConceptos("01").Cap2 <> 0 Then
                        efectoConceptos("01").Total = efectoConceptos("01").Cap2
                    Else
                        efectoConceptos("01").Total = 0
                    End If
                End If
            Else
                ' Both branches copy "DVIG".Total into Cap1. They differ only in whether the
                ' worker's validity movements are consulted.
                If efectoConceptos("DVIG").Capturado Then
                    efectoConceptos("01").Cap1 = efectoConceptos("DVIG").Total
                    efectoConceptos("01").Total = efectoTrabajador.SueldoDiario * efectoConceptos("01").Cap1
                Else
                    efectoConceptos("01").Cap1 = efectoConceptos("DVIG").Total
                    efectoTrabajador.LoadKardexBasico()
                    ' VB's And does not short-circuit, so GetValidaSueldosVigenciaMovimiento is
                    ' called even when modo is not "N". Only the combined result decides the
                    ' branch.
                    If efectoTrabajador.GetValidaSueldosVigenciaMovimiento(efectoTrabajador.ClaveCompania.Trim, efectoPeriodo.TipoNomina.ToString.Trim) And modo = "N" Then
                        ' This call receives the worker object itself together with the payroll
                        ' type. It runs before vig_sueldo_diario is read on the next line.
                        efectoTrabajador.MovimientoEnPeriodoActualVigenciasSueldoDiario(efectoTrabajador, efectoPeriodo.TipoNomina.ToString.Trim)
                        ' vig_sueldo_diario is taken as the whole amount, not multiplied by Cap1.
                        ' Cap1 still holds "DVIG".Total but plays no part in the total on this
                        ' path.
                        efectoConceptos("01").Total = efectoTrabajador.vig_sueldo_diario
                    Else
                        efectoConceptos("01").Total = efectoTrabajador.SueldoDiario * efectoConceptos("01").Cap1
                    End If


                End If

            End If

            ' With Exento fixed at 0, Gravado always equals Total for this concept.
            efectoConceptos("01").Exento = 0
            efectoConceptos("01").Gravado = efectoConceptos("01").Total - efectoConceptos("01").Exento
            ' This is an accumulation, so calling the function twice in one run adds the amount
            ' twice to "PGR1".
            efectoConceptos("PGR1").Total += efectoConceptos("01").Total

        Catch ex As Exception
            ' The exception is not rethrown. Any field already assigned before the failure, such
            ' as "DNOM" or Cap1, keeps its new value.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "HONORARIOS"
    ''' <summary>
    ''' Concept "01A" takes captured Cap1 as its amount. Otherwise it takes the worker's
    ''' SueldoMensual, with no day count involved. The amount is added to "PGR1", and Exento is 0,
    ''' so Gravado equals Total.
    ''' </summary>
    Public Function p_01A_Honorarios(mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If mCONCEPTOS("01A").Capturado Then
                    mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1
                Else
                    mCONCEPTOS("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                ' "PGR1" uses only Total, so adding it before Exento and Gravado are set gives the
                ' same result as adding it afterwards.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("01A").Total
                mCONCEPTOS("01A").Exento = 0
                mCONCEPTOS("01A").Gravado = mCONCEPTOS("01A").Total - mCONCEPTOS("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function
#End Region

#Region "HONORARIOS_ASIMILABLES"
    ''' <summary>
    ''' Concept "01B" only gets a new Total when it was captured, in which case Cap1 is the amount.
    ''' Otherwise Total keeps whatever value it already held, and that value is still added to
    ''' "PGR1".
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If mCONCEPTOS("01B").Capturado Then
                    mCONCEPTOS("01B").Total = mCONCEPTOS("01B").Cap1
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("01B").Total
                mCONCEPTOS("01B").Exento = 0
                mCONCEPTOS("01B").Gravado = mCONCEPTOS("01B").Total - mCONCEPTOS("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function
#End Region

#End Region


#Region "CONCEPTOS"

    ''' <summary>
    ''' Computes concept "02". When it is captured, Cap1 is a day count: its amount is days ×
    ''' SueldoDiario, the days are added to "DNOM", and they are stored in "SEPD".Total. Otherwise
    ''' Cap2, then Cap3, is taken as a fixed amount. When not captured, the day count comes from
    ''' "SEPD". Unlike the salary, this concept is not added to "PGR1".
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim mDiasSeptimo As CLS_CONCEPTO = mCONCEPTOS("02")
            If mDiasSeptimo.Capturado Then
                If mDiasSeptimo.Cap1 <> 0 Then
                    mDiasSeptimo.Total = mDiasSeptimo.Cap1 * mTRABAJADOR.SueldoDiario
                    ' For example, if p_01_Sueldo left "DNOM" at 6 and Cap1 is 1, "DNOM" becomes 7
                    ' and the amount at a SueldoDiario of 300 is 300.
                    mCONCEPTOS("DNOM").Total += mDiasSeptimo.Cap1
                    ' "SEPD".Total is overwritten with the captured days. It is the same field the
                    ' non-captured branch below reads when PagoVigencia is not "NO".
                    mCONCEPTOS("SEPD").Total = mDiasSeptimo.Cap1
                Else
                    If mDiasSeptimo.Cap2 <> 0 Then
                        mDiasSeptimo.Total = mDiasSeptimo.Cap2
                    Else
                        If mDiasSeptimo.Cap3 <> 0 Then
                            mDiasSeptimo.Total = mDiasSeptimo.Cap3
                        Else
                            mDiasSeptimo.Total = 0
                        End If
                    End If
                End If


            Else
                ' The parameter picks which "SEPD" field supplies the days. With "NO" it is Cap1;
                ' with any other value it is Total. Either way the days are multiplied by
                ' SueldoDiario.
                If gPARAMS02.PagoVigencia = "NO" Then
                    mDiasSeptimo.Cap1 = mCONCEPTOS("SEPD").Cap1
                    mDiasSeptimo.Total = mDiasSeptimo.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    mDiasSeptimo.Cap1 = mCONCEPTOS("SEPD").Total
                    mDiasSeptimo.Total = mDiasSeptimo.Cap1 * mTRABAJADOR.SueldoDiario
                End If

            End If
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept "02A" as a negative amount. A captured Cap1 of 2 days at a SueldoDiario of
    ''' 300 gives −600 and stores 2 in "DIASF". A non-captured run reads the days back from
    ''' "DIASF".Total. Cap2 and Cap3 are taken exactly as entered, without the sign flip, so a
    ''' positive Cap2 yields a positive total.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim mDiasFalta As CLS_CONCEPTO = mCONCEPTOS("02A")
            If mDiasFalta.Capturado Then
                If mDiasFalta.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = mDiasFalta.Cap1
                    mDiasFalta.Total = mDiasFalta.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mDiasFalta.Cap2 <> 0 Then
                        mDiasFalta.Total = mDiasFalta.Cap2
                    Else
                        If mDiasFalta.Cap3 <> 0 Then
                            mDiasFalta.Total = mDiasFalta.Cap3
                        Else
                            mDiasFalta.Total = 0
                        End If
                    End If
                End If
            Else
                mDiasFalta.Cap1 = mCONCEPTOS("DIASF").Total
                ' Both branches compute the same product, so the threshold of 15 days does not
                ' change the amount.
                If mCONCEPTOS("DIASF").Total >= 15 Then
                    mDiasFalta.Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                Else
                    mDiasFalta.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
            End If
            mDiasFalta.Exento = 0
            mDiasFalta.Gravado = mDiasFalta.Total - mDiasFalta.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust for concept "02B", with the day count shared through
    ''' "DINCAP". A captured Cap1 of 3 at 300 gives −900, and Cap2 or Cap3 are used unsigned.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mINCAPEG As CLS_CONCEPTO = mCONCEPTOS("02B")
            If mINCAPEG.Capturado Then
                If mINCAPEG.Cap1 <> 0 Then
                    mCONCEPTOS("DINCAP").Total = mINCAPEG.Cap1
                    mINCAPEG.Total = mINCAPEG.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mINCAPEG.Cap2 <> 0 Then
                        mINCAPEG.Total = mINCAPEG.Cap2
                    Else
                        If mINCAPEG.Cap3 <> 0 Then
                            mINCAPEG.Total = mINCAPEG.Cap3
                        Else
                            mINCAPEG.Total = 0
                        End If
                    End If
                End If
            Else
                mINCAPEG.Cap1 = mCONCEPTOS("DINCAP").Total
                mINCAPEG.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mINCAPEG.Exento = 0
            mINCAPEG.Gravado = mINCAPEG.Total - mINCAPEG.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept "02C", with days kept in "DIASM". The result is negative when
    ''' derived from days, for example 5 days at 200 gives −1000, and as entered when it comes from
    ''' Cap2 or Cap3.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mINCAPMAT As CLS_CONCEPTO = mCONCEPTOS("02C")
            If mINCAPMAT.Capturado Then
                If mINCAPMAT.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = mINCAPMAT.Cap1
                    mINCAPMAT.Total = mINCAPMAT.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mINCAPMAT.Cap2 <> 0 Then
                        mINCAPMAT.Total = mINCAPMAT.Cap2
                    Else
                        If mINCAPMAT.Cap3 <> 0 Then
                            mINCAPMAT.Total = mINCAPMAT.Cap3
                        Else
                            mINCAPMAT.Total = 0
                        End If
                    End If
                End If
            Else
                mINCAPMAT.Cap1 = mCONCEPTOS("DIASM").Total
                mINCAPMAT.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mINCAPMAT.Exento = 0
            mINCAPMAT.Gravado = mINCAPMAT.Total - mINCAPMAT.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept "02D", with days kept in "DIAST". Days multiplied by SueldoDiario
    ''' and negated give the total, unless a non-zero Cap2 or Cap3 supplies it directly.
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mINCAPRT As CLS_CONCEPTO = mCONCEPTOS("02D")
            If mINCAPRT.Capturado Then
                If mINCAPRT.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = mINCAPRT.Cap1
                    mINCAPRT.Total = mINCAPRT.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mINCAPRT.Cap2 <> 0 Then
                        mINCAPRT.Total = mINCAPRT.Cap2
                    Else
                        If mINCAPRT.Cap3 <> 0 Then
                            mINCAPRT.Total = mINCAPRT.Cap3
                        Else
                            mINCAPRT.Total = 0
                        End If
                    End If
                End If
            Else
                mINCAPRT.Cap1 = mCONCEPTOS("DIAST").Total
                mINCAPRT.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mINCAPRT.Exento = 0
            mINCAPRT.Gravado = mINCAPRT.Total - mINCAPRT.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept "02E", with days kept in "DIASO". A non-captured run recomputes
    ''' −days × SueldoDiario from "DIASO".Total.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mPERMISO_SOL As CLS_CONCEPTO = mCONCEPTOS("02E")
            If mPERMISO_SOL.Capturado Then
                If mPERMISO_SOL.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = mPERMISO_SOL.Cap1
                    mPERMISO_SOL.Total = mPERMISO_SOL.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mPERMISO_SOL.Cap2 <> 0 Then
                        mPERMISO_SOL.Total = mPERMISO_SOL.Cap2
                    Else
                        If mPERMISO_SOL.Cap3 <> 0 Then
                            mPERMISO_SOL.Total = mPERMISO_SOL.Cap3
                        Else
                            mPERMISO_SOL.Total = 0
                        End If
                    End If
                End If
            Else
                mPERMISO_SOL.Cap1 = mCONCEPTOS("DIASO").Total
                mPERMISO_SOL.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mPERMISO_SOL.Exento = 0
            mPERMISO_SOL.Gravado = mPERMISO_SOL.Total - mPERMISO_SOL.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept "02F", with days kept in "DIASP". Days times SueldoDiario are
    ''' negated, while Cap2 or Cap3 amounts keep the sign they were captured with.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mPERMISO_SSUE As CLS_CONCEPTO = mCONCEPTOS("02F")
            If mPERMISO_SSUE.Capturado Then
                If mPERMISO_SSUE.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = mPERMISO_SSUE.Cap1
                    mPERMISO_SSUE.Total = mPERMISO_SSUE.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mPERMISO_SSUE.Cap2 <> 0 Then
                        mPERMISO_SSUE.Total = mPERMISO_SSUE.Cap2
                    Else
                        If mPERMISO_SSUE.Cap3 <> 0 Then
                            mPERMISO_SSUE.Total = mPERMISO_SSUE.Cap3
                        Else
                            mPERMISO_SSUE.Total = 0
                        End If
                    End If
                End If
            Else
                mPERMISO_SSUE.Cap1 = mCONCEPTOS("DIASP").Total
                mPERMISO_SSUE.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mPERMISO_SSUE.Exento = 0
            mPERMISO_SSUE.Gravado = mPERMISO_SSUE.Total - mPERMISO_SSUE.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept "02G", with the count kept in "DIASR". Each unit of Cap1 is priced
    ''' at one full SueldoDiario and negated, so 2 units at 300 give −600.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mRETARDOS As CLS_CONCEPTO = mCONCEPTOS("02G")
            If mRETARDOS.Capturado Then
                If mRETARDOS.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = mRETARDOS.Cap1
                    mRETARDOS.Total = mRETARDOS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mRETARDOS.Cap2 <> 0 Then
                        mRETARDOS.Total = mRETARDOS.Cap2
                    Else
                        If mRETARDOS.Cap3 <> 0 Then
                            mRETARDOS.Total = mRETARDOS.Cap3
                        Else
                            mRETARDOS.Total = 0
                        End If
                    End If
                End If
            Else
                mRETARDOS.Cap1 = mCONCEPTOS("DIASR").Total
                mRETARDOS.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mRETARDOS.Exento = 0
            mRETARDOS.Gravado = mRETARDOS.Total - mRETARDOS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept "02H", with days kept in "DIASS". A captured Cap1 of zero falls
    ''' through to Cap2, then Cap3, and ends at 0 when all are zero.
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mSUSPENDIDO As CLS_CONCEPTO = mCONCEPTOS("02H")
            If mSUSPENDIDO.Capturado Then
                If mSUSPENDIDO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = mSUSPENDIDO.Cap1
                    mSUSPENDIDO.Total = mSUSPENDIDO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mSUSPENDIDO.Cap2 <> 0 Then
                        mSUSPENDIDO.Total = mSUSPENDIDO.Cap2
                    Else
                        If mSUSPENDIDO.Cap3 <> 0 Then
                            mSUSPENDIDO.Total = mSUSPENDIDO.Cap3
                        Else
                            mSUSPENDIDO.Total = 0
                        End If
                    End If
                End If
            Else
                mSUSPENDIDO.Cap1 = mCONCEPTOS("DIASS").Total
                mSUSPENDIDO.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mSUSPENDIDO.Exento = 0
            mSUSPENDIDO.Gravado = mSUSPENDIDO.Total - mSUSPENDIDO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept "02I", with days kept in "DIASC", but the sign is not flipped. Here
    ''' days × SueldoDiario give a positive amount, so 2 days at 300 give 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mPCSUELDO As CLS_CONCEPTO = mCONCEPTOS("02I")
            If mPCSUELDO.Capturado Then
                If mPCSUELDO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASC").Total = mPCSUELDO.Cap1
                    mPCSUELDO.Total = mPCSUELDO.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mPCSUELDO.Cap2 <> 0 Then
                        mPCSUELDO.Total = mPCSUELDO.Cap2
                    Else
                        If mPCSUELDO.Cap3 <> 0 Then
                            mPCSUELDO.Total = mPCSUELDO.Cap3
                        Else
                            mPCSUELDO.Total = 0
                        End If
                    End If
                End If
            Else
                mPCSUELDO.Cap1 = mCONCEPTOS("DIASC").Total
                mPCSUELDO.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            mPCSUELDO.Exento = 0
            mPCSUELDO.Gravado = mPCSUELDO.Total - mPCSUELDO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "02P" treats a captured Cap1 as an amount, not as days, and ignores Cap2 and Cap3.
    ''' Unlike the neighbouring functions, a captured run does not write back to its companion
    ''' "DPXP". A non-captured run multiplies "DPXP".Total days by SueldoDiario, with no sign flip.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mPermisoPaternidad As CLS_CONCEPTO = mCONCEPTOS("02P")
            If mPermisoPaternidad.Capturado Then
                If mPermisoPaternidad.Cap1 <> 0 Then
                    mPermisoPaternidad.Total = mPermisoPaternidad.Cap1
                Else
                    mPermisoPaternidad.Total = 0
                End If
            Else
                mPermisoPaternidad.Cap1 = mCONCEPTOS("DPXP").Total
                mPermisoPaternidad.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            mPermisoPaternidad.Exento = 0
            mPermisoPaternidad.Gravado = mPermisoPaternidad.Total - mPermisoPaternidad.Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as the negative day-based concepts, for "02J" with days kept in "DIASX". For
    ''' example, 4 days at 250 give −1000.
    ''' </summary>
    Public Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mDESCANSOXVAC As CLS_CONCEPTO = mCONCEPTOS("02J")
            If mDESCANSOXVAC.Capturado Then
                If mDESCANSOXVAC.Cap1 <> 0 Then
                    mCONCEPTOS("DIASX").Total = mDESCANSOXVAC.Cap1
                    mDESCANSOXVAC.Total = mDESCANSOXVAC.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mDESCANSOXVAC.Cap2 <> 0 Then
                        mDESCANSOXVAC.Total = mDESCANSOXVAC.Cap2
                    Else
                        If mDESCANSOXVAC.Cap3 <> 0 Then
                            mDESCANSOXVAC.Total = mDESCANSOXVAC.Cap3
                        Else
                            mDESCANSOXVAC.Total = 0
                        End If
                    End If
                End If
            Else
                mDESCANSOXVAC.Cap1 = mCONCEPTOS("DIASX").Total
                mDESCANSOXVAC.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            mDESCANSOXVAC.Exento = 0
            mDESCANSOXVAC.Gravado = mDESCANSOXVAC.Total - mDESCANSOXVAC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

#End Region

#Region "COMISIONES"

    ''' <summary>
    ''' Concept "03" ignores the Capturado flag and takes the first non-zero of Cap1, Cap2 and Cap3
    ''' as its amount; Cap1 0 and Cap2 1500 give 1500. When all three are zero, Total keeps its
    ''' prior value, and that value is still added to "PGR1".
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS


                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

#End Region


#Region "04 CUARTOS_EXTRAS"

    ''' <summary>
    ''' Concept "04" starts from a Total of 0. When captured, Cap1 is a count priced at
    ''' gPARAMS02.CuartosExtras, plus Cap2 as an extra amount. Otherwise
    ''' CLS_CALCULO.CalculoCuartosExtras is queried for the worker and the period's dates, and the
    ''' count and cost are read from the first row. The final Total is added to "PGR1".
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mConsulta As New DataTable
        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTraba As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPeriod As CLS_PERIODO = mPERIODO

            Dim mDRDatos As DataRow
            Dim mTemp As Double = 0
            Dim mCantCuartos As Integer = 0

            ' This reset means a query result of Nothing leaves the total at 0 rather than at a
            ' stale value. On that path Cap1 is left untouched.
            mCONCEPTO("04").Total = 0

            If mCONCEPTO("04").Capturado Then
                ' For example, Cap1 of 3 at a CuartosExtras rate of 150, plus Cap2 of 100, gives
                ' 550.
                mCONCEPTO("04").Total = mCONCEPTO("04").Cap1 * gPARAMS02.CuartosExtras
                mCONCEPTO("04").Total += mCONCEPTO("04").Cap2
            Else
                ' The company and worker keys are trimmed and the form key is uppercased and
                ' trimmed before the query. The same rate used in the captured branch is also
                ' passed in.
                mConsulta = CLS_CALCULO.CalculoCuartosExtras(mTraba.ClaveCompania.Trim, _
                                                             mTraba.Clave.Trim, _
                                                             mPeriod.FechaInicial, _
                                                             mPeriod.FechaFinal, _
                                                             gPARAMS02.CuartosExtras, _
                                                             gPARAMS02.ClaveFormulario.ToUpper.Trim)
                If mConsulta IsNot Nothing Then
                    If mConsulta.Rows.Count > 0 Then
                        mDRDatos = mConsulta.Rows(0)
                        ' IIf evaluates both arms, so the column is read either way. Only the
                        ' selected value reaches CDbl, so a DBNull cost becomes 0.
                        mTemp = CDbl(IIf(Not IsDBNull(mDRDatos("COSTO_TOTAL")), mDRDatos("COSTO_TOTAL"), 0))
                        ' The count goes through CInt, so a fractional count is rounded to an
                        ' integer before it is stored in Cap1.
                        mCantCuartos = CInt(IIf(Not IsDBNull(mDRDatos("TOTAL_CUARTOS")), mDRDatos("TOTAL_CUARTOS"), 0))
                    End If
                    ' These assignments run for any non-Nothing table. An empty table therefore
                    ' sets Cap1 and Total to 0 from the initial values of the locals.
                    mCONCEPTO("04").Cap1 = mCantCuartos
                    mCONCEPTO("04").Total = mTemp
                End If
            End If

            ' Both the captured and queried paths reach this accumulation. The reset to 0 above
            ' ensures only this run's amount for "04" is added.
            mCONCEPTO("PGR1").Total += mCONCEPTO("04").Total
            mCONCEPTO("04").Exento = 0
            mCONCEPTO("04").Gravado = mCONCEPTO("04").Total - mCONCEPTO("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


#End Region

End Class
