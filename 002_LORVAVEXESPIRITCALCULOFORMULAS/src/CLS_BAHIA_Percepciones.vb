' Computes per-worker amounts for a set of payroll concepts by writing the Total, Exento and
' Gravado fields of entries in a concept collection looked up by key. Each Public Function handles
' one concept. An amount keyed in through Cap1, Cap2 or Cap3 is used when the entry is marked
' Capturado; otherwise the amount is derived from worker fields, period fields, saldos and the
' global gPARAMS02 parameters. Several functions add into shared accumulator entries such as PGR2,
' PGR3 and EXEN, and some read entries other functions fill, so call order matters: for example,
' 44Z folds in 44, 44A and 28 and then zeroes them. No function assigns a return value, so each
' returns Nothing. Any exception is shown in a MessageBox and swallowed, and writes made before
' the error stay in place.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Partial Public Class CLS_BAHIA : Implements I_FORMULARIO
#Region "31_PTU_PAGO"
    ''' <summary>
    ''' Sets concept 31 and splits it at fifteen times the value from GetSalarioMinimo_. Example:
    ''' with a value of 200 the limit is 3000. A Total of 5000 gives EX31 3000, PGR3 plus 2000,
    ''' Exento 3000 and Gravado 2000. A Total of 2000 is all Exento and adds nothing to PGR3. The
    ''' With blocks on the worker and period add nothing, because every member access goes through
    ''' the concept collection.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                       As Object
        'Descripcion : FORMULA DE '31_PTU_PAGO_'
        ' parametros : clave  concepto, concepto   [ selecccionar parametro ]... '
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Captured amounts are taken by priority: the first nonzero of Cap1, Cap2,
                        ' Cap3 wins, and all three zero gives 0. When the entry is not captured,
                        ' the Total already held by entry 31 is used unchanged.
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                        Dim smm1 As Double
                        smm1 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("31").Total > smm1 Then
                            .Item("EX31").Total = smm1
                            ' PGR3 is added to, not assigned, so calling this function twice in
                            ' one run adds the excess twice.
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = smm1
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            ' In this branch EX31 equals Total, so the amount added to PGR3 is
                            ' always zero.
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "31A_COMPENSACION_PTU"
    ''' <summary>
    ''' Sets concept 31A and adds its whole Total to PGR2. A captured Cap3 overrides the rest;
    ''' otherwise Total is Cap1 times Cap2. For example, Cap1 3 and Cap2 500 give 1500. Exento is
    ''' fixed at 0, so all of it is Gravado.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                       As Object
        'Descripcion : FORMULA DE '31A_COMPENSACION_PTU'
        ' parametros : clave  concepto, concepto   [ selecccionar parametro ]... '
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                ' The addition runs even when 31A is not captured, so any Total already held by
                ' 31A still adds into PGR2.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "GRATIF_RETIRO"
    ''' <summary>
    ''' Sets concept 32B from Cap1 or Cap2, ignoring Cap3, and adds its Total into PGR2 with nothing
    ''' Exento. An uncaptured entry keeps its prior Total, and that Total is still added to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                          As Object
        'Descripcion : FORMULA '32B_GRATIF_RETIRO_'
        ' parametros : clave  concepto, concepto   [ selecccionar parametro ]... '
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "p_40_PremioPuntualidad_"
    ''' <summary>
    ''' Sets concept 40 from captured amounts. Otherwise it sets the fixed PremioPuntualidadSc
    ''' amount when the worker's trimmed CategoriaFactor is "S" and DAUS is zero. If neither
    ''' applies, the Total keeps whatever it held.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                           As Object

        'Descripcion : FORMULA 'PREMIO PUNTUALIDAD'
        ' parametros :
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            Dim smm As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS.Item("40")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' VB's And evaluates both sides, so DAUS is read even when the category is not
                    ' "S". A CategoriaFactor of Nothing would throw at Trim and end up in the
                    ' catch block.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DAUS").Total = 0 Then .Total = gPARAMS02.PremioPuntualidadSc
                End If

                ' Gets an exact key match in a comma-delimited list by wrapping the trimmed Clave
                ' in commas. The list must also start and end with a comma: ",101,205," matches
                ' worker 101 but not 10. Listed workers leave the function here, so their Exento
                ' and Gravado are not updated, while the Total set above stays.
                If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                    Exit Function
                End If

                ' Every other worker gets the full Total as Gravado.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "41_PREMIO_ASISTENCIA"
    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad for concept 41. It uses PremioAsistenciaSc as the fixed
    ''' amount and Trab_p_asis as the comma-delimited skip list.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                          As Object
        'Descripcion : FORMULA '41_PREMIO_ASISTENCIA_'
        ' parametros :
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            Dim smm As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS.Item("41")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DAUS").Total = 0 Then .Total = gPARAMS02.PremioAsistenciaSc
                End If

                ' As in concept 40, a match exits before Exento and Gravado are set, leaving them
                ' at their prior values.
                If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                    Exit Function
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FONDO_AHORRO_"
    ''' <summary>
    ''' Sets concept 42 when it is not captured. It takes the worker's daily wage times the paid
    ''' days, plus concept 14's Total, and multiplies by a rate from gPARAMS02. The result is
    ''' capped, and the whole amount is Exento and added into EXEN. A captured entry takes Cap1 or 0
    ''' and leaves EX42, EXEN, Exento and Gravado untouched.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                As Object
        'Descripcion : FONDO DE AHORRO
        ' parametros :
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            Dim Diasc As Double = 0
            Dim AUSENTISMO As Double = 0
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            Else
                                mCONCEPTOS.Item("42").Total = 0
                            End If
                        Else
                            Dim vs As Double
                            vs = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            Dim smm2 As Double
                            Dim TA As Double
                            ' Cap for the contribution. Example: a value of 100 gives 100 ×
                            ' 30.4166 = 3041.66, then × 10 = 30416.6, then × 0.13 = 3954.158, and
                            ' halving at the next line gives 1977.079.
                            smm2 = vs * 30.4166 * 10 * 0.13
                            smm2 = smm2 / 2
                            Dim DiasPeriodoMensualN As Integer = mPERIODO.Dias
                            Dim dias As Double = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total)
                            ' Diasc collects the extra day counts added to the payroll days.
                            ' Absence days from DAUS are subtracted on the next step.
                            Diasc = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total
                            AUSENTISMO = .Item("DAUS").Total
                            ' Example: DNOM 15, Diasc 0 and DAUS 2 give 13 days. A negative result
                            ' is clamped to 0 on the next line, so the contribution can only fall
                            ' to the concept 14 part.
                            dias = .Item("DNOM").Total + Diasc - AUSENTISMO
                            If dias <= 0 Then dias = 0

                            ' Only the first character of the trimmed TipoTrabajador is checked.
                            ' "S" selects FondoAhorroSp and anything else selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                TA = gPARAMS02.FondoAhorroSp
                            Else
                                TA = gPARAMS02.FondoAhorroCp
                            End If

                            ' Example: SueldoDiario 200, 13 days, concept 14 at 0 and a rate of
                            ' 0.1 give 260. That is below the cap, so it is kept.
                            Dim T As Double = (mTRABAJADOR.SueldoDiario * dias + .Item("14").Total) * TA
                            If T > smm2 Then T = smm2

                            ' The computed day count is written back into Cap1, so the entry shows
                            ' the days used. The entry is still not marked Capturado, so the next
                            ' call recomputes it.
                            .Item("42").Cap1 = dias
                            .Item("42").Total = T
                            .Item("EX42").Total = T
                            ' EXEN is accumulated, so a repeated call adds the same amount again.
                            .Item("EXEN").Total += .Item("EX42").Total
                            .Item("42").Exento = T
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento


                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "42A Intereses Fondo de Ahorro"
    ''' <summary>
    ''' Sets concept 42A from the first nonzero captured amount and marks it as neither Exento nor
    ''' Gravado. Both fields are forced to 0 even though Total may be nonzero.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                                As Object
        'Descripcion : INTERSES A FAVOR DEL FONDO DE AHORRO
        ' parametros :
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
#End Region

#Region "VALE_DE_GASOLINA"
    ''' <summary>
    ''' Sets concept 43 from the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. When
    ''' all three are zero, the prior Total is kept. The full Total is Gravado.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                As Object
        'Descripcion : FORMULA '43_VALE_DE_GASOLINA_'
        ' parametros : clave  concepto, concepto   [ selecccionar parametro ]... '
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf mCONCEPTOS.Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf mCONCEPTOS.Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEVOLUCION FONDO DE AHORRO TRABAJADOR"
    ''' <summary>
    ''' Sets concept 44 from captured amounts. Otherwise it takes the Saldo of entry 54 in the saldo
    ''' collection, and when no such entry is returned the Total is left as it was. Exento and
    ''' Gravado are both 0. The outer With on the annual collection is not referenced.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        'Descripcion : FORMULA 'DEVOLUCION_FA_TRABAJADOR'
        ' parametros :
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try

            With mANUALES
                With mCONCEPTOS
                    With .Item("44")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            ' Guards against the saldo collection returning Nothing for key 54.
                            ' Reading Saldo without this check would throw.
                            If Not mSALDOS.Item("54") Is Nothing Then
                                .Total = mSALDOS.Item("54").Saldo
                            End If
                        End If
                        .Exento = 0
                        .Gravado = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEVOLUCION FONDO DE AHORRO EMPRESA"
    ''' <summary>
    ''' Same as p_44_DevolucionFondoAhorroTrabajador, but it writes concept 44A and reads saldo
    ''' entry 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        'Descripcion : FORMULA 'DEVOLUCION_FA_EMPRESA'
        ' parametros :
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try

            With mANUALES
                With mCONCEPTOS
                    With .Item("44A")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            If Not mSALDOS.Item("54A") Is Nothing Then
                                .Total = mSALDOS.Item("54A").Saldo
                            End If
                        End If
                        .Exento = 0
                        .Gravado = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#Region "LIQUIDACION FONDO DE AHORRO TRABAJADOR"
    ''' <summary>
    ''' Writes to entry 43, the same key p_43_ValesGasolina_ fills, so whichever of the two runs
    ''' later decides its Total. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        'Descripcion : FORMULA 'LIQUIDACION_FA_TRABAJADOR'
        ' parametros :
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try

            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Division binds tighter than subtraction, so only concept 71's Total is
                    ' halved. Example: AcumuladoAnual 1000 and a 71 Total of 300 give 1000 − 150 =
                    ' 850.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region

#Region "LIQUIDACION FONDO DE AHORRO EMPRESA"
    ''' <summary>
    ''' Sets concept 43A. When it is not captured, it uses the same expression as
    ''' p_43_LiquidacionFondoAhorroTrabajador over entries 54 and 71, so both concepts get the same
    ''' uncaptured amount. Exento and Gravado are not touched.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        'Descripcion : FORMULA 'LIQUIDACION_FA_EMPRESA'
        ' parametros :
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try

            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#Region "LIQUIDACION FONDO DE AHORRO EMPRESA TRABAJADOR"
    ''' <summary>
    ''' Folds concepts 44, 44A and 28 into 44Z and then zeroes those three, so their amounts remain
    ''' only in 44Z. It must run after the functions that set 44 and 44A, or it sums stale or zero
    ''' values. Exento and Gravado of 44Z are both 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                            As Object
        'Descripcion : FORMULA 'LIQUIDACION_FAEMPTRAB'
        ' parametros :
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try

            With mCONCEPTOS
                ' A captured entry with all three Cap values zero keeps its prior Total.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The three source Totals are cleared on both paths, including when 44Z was
                ' captured. A captured 44Z therefore discards them without adding them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "VALES_DE_DESPENSA"
    ''' <summary>
    ''' Sets concept 45. A captured Cap1 is used as is. Otherwise an amount is computed from daily
    ''' wage and days, capped and rounded, but only on the first sequence of nomina types 1 and 2.
    ''' In both cases the Exento part is capped at thirty times the UMA or minimum daily value and
    ''' added into EX49 and EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                             As Object
        'Descripcion : FORMULA '45_VALES_DE_DESPENSA_'
        ' parametros : clave  concepto, concepto   [ selecccionar parametro ]... '
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim DIASPENDIENTES As Double
                        ' The value returned here serves as the day count for the uncaptured
                        ' calculation. A zero result skips that calculation entirely and leaves
                        ' concept 45 unchanged.
                        DIASPENDIENTES = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        Dim vsm As Double
                        Dim smm1 As Double
                        Dim smm2 As Double
                        Dim MontoExento As Double
                        If .Item("45").Capturado Then
                            ' A worker whose Aplica_Uma is exactly "SI" is measured against
                            ' UMA_Diario. Any other value, including different case, uses
                            ' SalarioMinimoDf.
                            vsm = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            smm1 = vsm * 30
                            ' Example: 108.57 × 30 = 3257.1, which rounds to 3257. Math.Round
                            ' rounds a .5 to the nearest even integer.
                            smm1 = Math.Round(smm1, 0)

                            .Item("45").Total = .Item("45").Cap1

                            ' Example: with a limit of 3257, a Cap1 of 4000 gives Exento 3257 and
                            ' Gravado 743. A Cap1 of 2000 is all Exento.
                            MontoExento = IIf(.Item("45").Total <= smm1, .Item("45").Total, smm1)
                            .Item("EX49").Total = MontoExento
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("45").Exento = MontoExento
                            .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                        Else

                            If DIASPENDIENTES <> 0 Then
                                Dim DiasPeriodoMensual As Integer
                                ' Assigning a Double to an Integer rounds to the nearest whole
                                ' number, with .5 going to the even integer, so 14.5 days becomes
                                ' 14 and 15.5 becomes 16.
                                DiasPeriodoMensual = DIASPENDIENTES

                                vsm = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                smm1 = vsm * 30
                                smm1 = Math.Round(smm1, 0)

                                Dim slbar As Double = 0
                                .Item("45").Total = 0

                                ' And binds tighter than Or, so this reads (TipoNomina 1 And
                                ' SecuenciaActual 1) Or (TipoNomina 2 And SecuenciaActual 1). For
                                ' any other type or sequence, slbar stays 0 and the concept ends
                                ' with a Total of 0.
                                If mPERIODO.TipoNomina = 1 And mPERIODO.SecuenciaActual = 1 Or mPERIODO.TipoNomina = 2 And mPERIODO.SecuenciaActual = 1 Then
                                    If .Item("45").Capturado Then
                                        slbar = .Item("45").Cap1
                                    Else
                                        smm2 = 0

                                        ' The first character of the trimmed TipoTrabajador
                                        ' chooses the rate, as in concept 42: "S" uses
                                        ' ValesDespensaSp, anything else ValesDespensaCp.
                                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then smm2 = gPARAMS02.ValesDespensaSp Else smm2 = gPARAMS02.ValesDespensaCp

                                        ' Example: SueldoDiario 200, 15 days, concept 14 at 0 and
                                        ' a rate of 0.1 give 300.
                                        slbar = (mTRABAJADOR.SueldoDiario * DiasPeriodoMensual + .Item("14").Total) * smm2
                                    End If
                                End If
                                ' Caps the amount at smm1. Because smm1 is already a whole number,
                                ' the rounding below can never push slbar above it.
                                slbar = If(slbar > smm1, smm1, slbar)

                                'Redondea: si la parte decimal es mayor a 0.5 le acumula 1 al entero, de lo contrario obtiene solo el entero.
                                If slbar - Decimal.Truncate(slbar) > 0.5 Then
                                    ' Only a fraction strictly above one half rounds up. For
                                    ' example, 12.51 becomes 13, while 12.5 and 12.49 become 12.
                                    slbar = Decimal.Add(Decimal.Truncate(slbar), 1)
                                Else
                                    slbar = Decimal.Truncate(slbar)
                                End If

                                .Item("45").Total = slbar

                                ' After the cap, Total is never above smm1 here, so the whole
                                ' Total is Exento and Gravado comes out 0.
                                MontoExento = IIf(.Item("45").Total <= smm1, .Item("45").Total, smm1)
                                ' The exemption total goes to EX49. Concept
                                ' 45's Gravado uses 45's own Total.
                                .Item("EX49").Total = MontoExento

                                ' EXEN is accumulated, so calling this function twice in one run
                                ' adds the exemption twice.
                                .Item("EXEN").Total += .Item("EX49").Total

                                .Item("45").Exento = MontoExento
                                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker's trimmed Clave, which identifies whose calculation
            ' failed.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "46 SUBSIDIO POR INCAPACIDAD"
    ''' <summary>
    ''' Sets concept 46 only when Subsidio_Incap is nonzero. When it is zero, the entry is left
    ''' entirely untouched. Cap1 is a day count paid at 0.4 of SueldoDiario, Cap2 a day count paid
    ''' at full SueldoDiario, and Cap3 a direct amount, taken in that priority.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                 As Object
        'Descripcion : FORMULA '46_SUBSIDIO_POR_INCAP_'
        ' parametros : clave  concepto, concepto   [ selecccionar parametro ]... '
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If gPARAMS02.Subsidio_Incap <> 0 Then

                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            ' Example: SueldoDiario 300 and Cap1 3 give 300 × 0.4 × 3 = 360.
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * (0.4) * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * (mCONCEPTOS.Item("46").Cap2)
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If

                        ' A Subsidio_Incap of exactly 1 makes the whole Total Gravado. Any other
                        ' nonzero value makes it all Exento. When all Cap values are zero, the
                        ' split uses the Total the entry already held.
                        mCONCEPTOS.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS.Item("46").Total)
                        mCONCEPTOS.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS.Item("46").Total, 0)

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "50_AJUSTE_SUELDOS_NETOS_"

    ''' <summary>
    ''' Sets concept 50 from the first nonzero of Cap1, Cap2, Cap3 without checking Capturado,
    ''' keeping the prior Total when all are zero. The whole Total is Gravado.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
           As Object
        'Descripcion : FORMULA '50_AJUSTE_SUELDOS_NETOS_'
        ' parametros : clave  concepto, concepto   [ selecccionar parametro ]... '
        'pTrabajo = TRABAJADOR
        'pPeriodo = PERIODO
        'pConceptos = COLLECTION DE CONCEPTOS
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
