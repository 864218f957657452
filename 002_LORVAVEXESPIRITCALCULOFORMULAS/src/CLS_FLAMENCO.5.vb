' Computes deduction concepts for one worker and one payroll period, each function handling one
' concept code and writing its result into that code's entry in the concept collection passed in.
' Some functions first check Capturado: a captured entry takes its Cap1 as Total. Otherwise they
' apply a rule built from the worker, the period, the global parameters in gPARAMS02 and, in
' places, totals of other concepts such as DVIG and DPEND, which must be computed before these
' run. Other functions take the first non-zero of Cap1, Cap2 and Cap3. Any exception is shown in a
' message box naming the function and is not rethrown.
Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CONEXION
Imports LORVAVEX.ESPIRIT.DESCONEXION
Imports LORVAVEX.ESPIRIT.EXEC_SQL
Imports LORVAVEX.ESPIRIT.Mensaje
Imports System.Windows.Forms

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept 58A. A captured entry wins. Otherwise the parameter amount
    ''' gPARAMS02.InscripcionSindical is set only when four things hold: the last movement is "A",
    ''' ignoring case; the trimmed worker type is SA or SB; and the movement date or pending days
    ''' qualify as described below. If any test fails, Total is left as it was.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "58A" 'CUOTA_INSCRIP_
            Dim Conc = mCONCEPTOS
            Dim cAnt = mANUALES
            '*************************************
            If Conc(LblConcepto).Capturado = True Then
                If Conc(LblConcepto).Cap1 <> 0 Then
                    Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
                Else
                    Conc(LblConcepto).Total = 0
                End If
            Else
                ' Because And binds tighter than Or, the last clause reads (FechaInicial <=
                ' FechaUltimoMov <= FechaFinal) Or DPEND > 0. A worker whose DPEND total is
                ' already positive therefore qualifies even when the movement date lies outside
                ' this period, and both period bounds are inclusive.
                If mTRABAJADOR.UltimoMovimiento IsNot Nothing _
                AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" _
                 And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
                 And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or Conc("DPEND").Total > 0) Then
                    'ANTES SE USO COMO VALOR EL CONCEPTO CON MAYOR IMPORTE
                    'AUTORIZADO EN JUNIO 4 DE 2009 
                    Conc(LblConcepto).Total = gPARAMS02.InscripcionSindical
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes 58B. A captured entry wins as in 58A. Otherwise a fixed 2.5 is set when
    ''' CategoriaFactor starts with S, and for any other category Total keeps its previous value.
    ''' </summary>
    Function d_58B_CUOTA_SIND_EXT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "58B" 'CUOTA_SIND_EXT
            Dim Conc = mCONCEPTOS
            Dim cAnt = mANUALES

            If Conc(LblConcepto).Capturado = True Then
                If Conc(LblConcepto).Cap1 <> 0 Then
                    Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
                Else
                    Conc(LblConcepto).Total = 0
                End If
            Else
                ' Mid(..., 1, 1) looks at the first character only, so "S1" and "SX" both match,
                ' while an empty category yields an empty string and no match.
                If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                    Conc(LblConcepto).Total = 2.5
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_SIND_EXT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the cafeteria deduction 59 as 20 percent of a daily base for each day counted in
    ''' DVIG plus DPEND. The deduction applies only to workers whose daily salary exceeds the limit
    ''' computed below and only when gPARAMS02.DescuentoComedor is on. A captured entry overrides
    ''' the rule.
    ''' </summary>
    Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "59" 'ALIMENTOS
            Dim Conc = mCONCEPTOS
            Dim T As Integer
            Dim P = mPERIODO
            Dim SMENS As Double
            With mTRABAJADOR
                ' The base is UMA_Diario when Aplica_Uma equals "SI" and SalarioMinimoDf for any
                ' other value. IIf evaluates both parameter reads before choosing.
                SMENS = IIf(.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            End With

            ' The limit is twice the base plus 20 percent: a base of 100 gives 100 * 2 * 1.2 =
            ' 240, so a worker earning 240 exactly is not charged.
            Dim LimiteDescCafeteria = SMENS * 2 * 1.2
            If Conc(LblConcepto).Capturado = True Then
                If Conc(LblConcepto).Cap1 <> 0 Then
                    Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
                Else
                    Conc(LblConcepto).Total = 0
                End If
            Else
                'VALIDAR QUE TENGA CONFIGURADO EL USO DE COMEDOR
                If mTRABAJADOR.SueldoDiario > LimiteDescCafeteria AndAlso gPARAMS02.DescuentoComedor Then
                    ' T is an Integer, so the summed day totals become a whole number before the
                    ' multiplication. DVIG and DPEND must already hold this period's values.
                    T = Conc("DVIG").Total + Conc("DPEND").Total
                    ' Example: base 100, DVIG 10 and DPEND 2 give T = 12 and Total = 100 * 0.2 *
                    ' 12 = 240. When the worker is at or below the limit, or the parameter is off,
                    ' Total is not touched.
                    Conc(LblConcepto).Total = SMENS * 0.2 * T
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 60A to the first non-zero of Cap1, Cap2 and Cap3, without consulting Capturado. When
    ''' all three are zero, Total is left unchanged, so any value it already held survives.
    ''' </summary>
    Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "60A" 'SEG_VIDA_CONFI
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to concept 60B.
    ''' </summary>
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "60B" 'DEDUCCION_COMP_PTU
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to the entry keyed "61".
    ''' </summary>
    Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "61" 'PAGO_X_CHEQUE
            Dim Conc = mCONCEPTOS
            Dim Trab = mTRABAJADOR
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to the entry keyed "61".
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "61" 'ANTICIPO_SUELDO
            Dim Conc = mCONCEPTOS
            Dim Trab = mTRABAJADOR
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For 62, Total is Cap1 when Cap1 is non-zero and 0 otherwise. Capturado is not checked, so
    ''' the entry is overwritten on every call, and Cap2 and Cap3 play no part.
    ''' </summary>
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Const LblConcepto = "62" 'DESCUENTO_PRESTAMO_FONDO_AHORRO
            Dim Conc = mCONCEPTOS
            Dim Pago As Double
            Dim Sal As CLS_SALDOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            Else
                Conc(LblConcepto).Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 63 from the balance rows. A captured entry wins. Otherwise Total and Saldo are
    ''' reset to zero first, so repeated calls do not add onto earlier results. Then each mSALDOS
    ''' row keyed "63" adds its installment to Total, capped at what is still owed, and adds its
    ''' leftover balance to Saldo.
    ''' </summary>
    Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Const LblConcepto = "63" 'PRESTAMO_CAJA_AHORRO
            Dim Conc = mCONCEPTOS
            Dim Pago As Double
            Dim Sal As CLS_SALDOS
            If Conc(LblConcepto).Capturado = True Then
                If Conc(LblConcepto).Cap1 <> 0 Then
                    Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
                Else
                    Conc(LblConcepto).Total = 0
                End If
            Else
                Conc(LblConcepto).Total = 0
                mCONCEPTOS("63").Saldo = 0
                ' A Nothing balance collection leaves both Total and Saldo at zero.
                If mSALDOS IsNot Nothing Then
                    For Each Sal In mSALDOS
                        If Sal.ClaveConcepto = "63" Then
                            ' Pago is the balance left after this installment. Example: Saldo 500
                            ' and Descuento 200 give Pago 300, so 200 is deducted. Saldo 150 and
                            ' Descuento 200 give Pago -50, so only the 150 owed is deducted. When
                            ' Pago is exactly 0, Saldo, which equals Descuento, is taken.
                            Pago = Sal.Saldo - Sal.Descuento
                            Conc("63").Total += IIf(Pago > 0, Sal.Descuento, Sal.Saldo)
                            ' The remainder of each matching row is added, so several "63"
                            ' rows accumulate their outstanding balances.
                            mCONCEPTOS("63").Saldo += IIf(Pago > 0, Pago, 0)
                        End If
                    Next
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 64 has only the captured path. A captured entry sets Total to Cap1, or to 0 when
    ''' Cap1 is zero. An entry that is not captured keeps whatever Total it already had, because no
    ''' rule runs.
    ''' </summary>
    Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "64" 'CAJA_DE_AHORRO

            If mCONCEPTOS(LblConcepto).Capturado = True Then
                If Not mCONCEPTOS(LblConcepto).Cap1 = 0 Then
                    mCONCEPTOS(LblConcepto).Total = mCONCEPTOS(LblConcepto).Cap1
                Else
                    mCONCEPTOS(LblConcepto).Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule as 64, applied to 64A.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Const LblConcepto = "64A" 'CAJA_DE_AHORRO_DIC
            Dim Conc = mCONCEPTOS
            If Conc(LblConcepto).Capturado = True Then
                If Not Conc(LblConcepto).Cap1 = 0 Then
                    Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
                Else
                    Conc(LblConcepto).Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 65. A captured entry wins. Otherwise a worker with a non-blank Referencia is
    ''' charged 20 percent of SalarioMinimoDf per period day. Unlike 59, the minimum-wage base is
    ''' used regardless of Aplica_Uma. Example: base 100 and 7 days give 100 * 0.2 * 7 = 140.
    ''' </summary>
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "65" 'HABITACION
            Dim Conc = mCONCEPTOS
            Dim Trab = mTRABAJADOR
            Dim P = mPERIODO
            Dim Tinyint As Double
            If Conc(LblConcepto).Capturado = True Then
                If Not Conc(LblConcepto).Cap1 = 0 Then
                    Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
                Else
                    Conc(LblConcepto).Total = 0
                End If
            Else
                Tinyint = gPARAMS02.SalarioMinimoDf
                ' Referencia is trimmed before the comparison, so a value of only spaces counts as
                ' blank, skips the charge and leaves Total unchanged.
                If Trab.Referencia.Trim <> "" Then
                    Conc(LblConcepto).Total = Tinyint * 0.2 * P.Dias
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule as 64, applied to 65A: without a capture, Total is left as it was.
    ''' </summary>
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Const LblConcepto = "65A" 'CxC_EMPLEADOS
            Dim Conc = mCONCEPTOS

            If Conc(LblConcepto).Capturado = True Then
                If Not Conc(LblConcepto).Cap1 = 0 Then
                    Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
                Else
                    Conc(LblConcepto).Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero chain over Cap1, Cap2 and Cap3 as 60A, applied to 65B.
    ''' </summary>
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "65B" 'GAFETES
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The chain differs here in one place: Cap1 is read as a number of days and priced at
    ''' SueldoDiario, while Cap2 and Cap3 are taken as amounts. Example: Cap1 3 with SueldoDiario
    ''' 250 gives 750. With Cap1 0 and Cap2 400, Total is 400. With all three at zero, Total is
    ''' untouched.
    ''' </summary>
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "65C" 'DIAS_PAGADOS_EXE
            Dim Conc = mCONCEPTOS
            Dim Trab = mTRABAJADOR
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1 * Trab.SueldoDiario
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to 65D.
    ''' </summary>
    Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "65D" 'CLASES_INGLES
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to 65E.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "65E" 'OTRAS_DEDUCCIONES
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to 65F.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "65F" 'TARJETA_SALUD
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to 65G.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "65G" 'UNIFORMES
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to 65H.
    ''' </summary>
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "65H" 'POBLADO_APOYO
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule as 64, applied to 65I: without a capture, Total is left as it was.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Const LblConcepto = "65I" 'CxC_HERRAMIENTAS_TRAB
            Dim Conc = mCONCEPTOS
            If Conc(LblConcepto).Capturado = True Then
                If Not Conc(LblConcepto).Cap1 = 0 Then
                    Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
                Else
                    Conc(LblConcepto).Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule as 64, applied to 65J: without a capture, Total is left as it was.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Const LblConcepto = "65J" 'CxC_TURIBONOS
            Dim Conc = mCONCEPTOS

            If Conc(LblConcepto).Capturado = True Then
                If Not Conc(LblConcepto).Cap1 = 0 Then
                    Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
                Else
                    Conc(LblConcepto).Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to 66A.
    ''' </summary>
    Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "66A" 'CURSO_INGLES
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to 66B.
    ''' </summary>
    Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "66B" 'CURSO_FRANCES
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero chain as 60A, applied to 66C. If all three captures are zero, Total
    ''' keeps its earlier value.
    ''' </summary>
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Const LblConcepto = "66C" 'DESC_CALZADO
            Dim Conc = mCONCEPTOS
            If Not Conc(LblConcepto).Cap1 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap1
            ElseIf Not Conc(LblConcepto).Cap2 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap2
            ElseIf Not Conc(LblConcepto).Cap3 = 0 Then
                Conc(LblConcepto).Total = Conc(LblConcepto).Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
   
End Class
