' Computes deduction columns for one worker and period by writing into the Total of each concept
' in the shared collection, keyed by column code such as "58A" or "65C". Most methods take a
' captured amount first: either Cap1, Cap2 and Cap3 in that order, or only Cap1 when the concept
' is flagged Capturado. A few derive the amount from the worker's daily wage, the period's days or
' values in gPARAMS02. No method returns a value; they work only by changing the collection, and
' d_AJUS_AJUSTES_ reads TOTA or CHEQ and adds to DEDU, so it depends on those totals being filled
' first. Every method catches any exception, shows it in a message box prefixed with its own name
' and swallows it, so the run continues with whatever was already assigned.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONCEPTOS.COLLECTIONS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO 'CLS_ALDEVIA ' Clase Maestra del grupo 1.

#Region "ALDEVIA"

    ''' <summary>
    ''' Sets the union enrollment fee for concept 58A. A captured value takes precedence; otherwise
    ''' new hires of type SA or SB are charged gPARAMS02.InscripcionSindical. If neither branch
    ''' applies, Total keeps the value it had on entry.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The automatic branch needs all of these: a last movement that is not Nothing and
            ' equals "A" in any case, a trimmed worker type of SA or SB, and either a movement
            ' date within the period bounds (inclusive) or a positive DPEND total. For example, an
            ' "a" movement on the period's first day for a worker typed "SB " qualifies.
            With mCONCEPTOS
                ' The mANUALES block closes at once, so every .Item below resolves against
                ' mCONCEPTOS, not the annual collection.
                With mANUALES
                End With
                ' Si el trabajador tiene Inscripción Manual.
                If .Item("58A").Capturado Then
                    'Capturada o Importada
                    If .Item("58A").Cap1 <> 0 Then 'Capturada 
                        .Item("58A").Total = .Item("58A").Cap1 'Capturada
                    Else
                        ' A concept flagged Capturado with Cap1 equal to zero is forced to zero.
                        ' This also suppresses the automatic fee that the ElseIf branch would
                        ' otherwise have charged.
                        .Item("58A").Total = 0
                    End If
                ElseIf Not mTRABAJADOR.UltimoMovimiento Is Nothing AndAlso _
                    mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And _
                    (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                    ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or .Item("DPEND").Total > 0) Then
                    ' Si el trabajador tiene movimiento de alta de tipo A y es SA o SB
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ' Aporte Alimentos
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Charges a meal discount only to workers whose daily wage is above a multiple of the
        ' minimum wage, and only when the comedor discount is switched on globally.
        Try
            ' Function: d_59_ALIMENTOS_
            ' Creado  : 07/julio/2008 - 11:40 - es ajustado
            ' Columnas: 59
            ' Si el sueldo es mayor a 2 s.m.d.f. y hay descuento de comedor
            ' se descuenta el 20% del salario minimo por dia.
            Dim mRptDias As Integer
            With mCONCEPTOS
                Dim dblTopeSalario As Double
                Dim dblSalarioMinimo As Double
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                dblSalarioMinimo = gPARAMS02.SalarioMinimoDf
                ' The cutoff is the minimum times 2 times 1.2, that is 2.4 times the minimum. With
                ' a minimum of 100 the cutoff is 240, so a daily wage of exactly 240 is not
                ' charged but 240.01 is.
                dblTopeSalario = dblSalarioMinimo * 2 * 1.2


                ' Capturado takes precedence. When it is set, Total becomes Cap1 or zero and the
                ' wage rule is not evaluated.
                If .Item("59").Capturado Then
                    'Capturada o Importada
                    If .Item("59").Cap1 <> 0 Then 'Capturada 
                        .Item("59").Total = .Item("59").Cap1 'Capturada
                    Else
                        .Item("59").Total = 0
                    
                    End If
                ElseIf mTRABAJADOR1.SueldoDiario > dblTopeSalario AndAlso gPARAMS02.DescuentoComedor Then
                    ' Days are the sum of the DVIG and DPEND totals, so those concepts must
                    ' already be computed. CInt rounds halves to the even integer, so 14.5 days
                    ' becomes 14 and 15.5 becomes 16.
                    mRptDias = CInt(.Item("DVIG").Total + .Item("DPEND").Total)
                    ' Charges 20% of the daily minimum for each day. With a minimum of 100 and 15
                    ' days, Total = 100 * 0.2 * 15 = 300. When the wage is at or below the cutoff,
                    ' or DescuentoComedor is off, Total is left unchanged.
                    .Item("59").Total = dblSalarioMinimo * 0.2 * mRptDias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero of Cap1, Cap2 and Cap3 into Total for 60A, ignoring the Capturado
    ''' flag. For example, Cap1 = 0, Cap2 = 50 and Cap3 = 80 gives 50. When all three are zero,
    ''' Total is not touched, so a value set earlier in the run survives.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then 'Capturada 
                    .Item("60A").Total = .Item("60A").Cap1 'Capturada
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2 '2= Importada
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3 '3= Seguro de Vida
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same Cap1, Cap2, Cap3 precedence as 60A. The test is only against zero, so a
    ''' negative Cap1 is non-zero and wins over the later slots too.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then 'Capturada 
                    .Item("60B").Total = .Item("60B").Cap1 'Capturada
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2 '2= Importada
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3 '3= PTU
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ' Anticipo Sueldo
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ''Function: d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 
            ''Columnas: 61
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                ' Cap3 is consulted only when both Cap1 and Cap2 are zero. A captured advance of 1
                ' therefore masks an imported one of 500.
                If .Item("61").Cap1 <> 0 Then 'Capturada 
                    .Item("61").Total = .Item("61").Cap1 'Capturada
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2 '2= Importada
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3 '3= Anticipo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado, Cap2 and Cap3, and overwrites Total whenever it runs: Cap1 when non-zero,
    ''' otherwise zero. Any amount placed in 62 earlier in the run is discarded.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("62").Cap1 <> 0 Then 'Capturada 
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1 'Capturada
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 64A is flagged Capturado; Total then becomes Cap1, or zero when Cap1 is zero.
    ''' A concept not flagged Capturado keeps its existing Total, even if Cap1 holds a value.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    'Capturada o Importada
                    If .Item("64A").Cap1 <> 0 Then 'Capturada 
                        .Item("64A").Total = .Item("64A").Cap1 'Capturada
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing deduction. A captured 65 takes Cap1 or zero; otherwise the charge is computed from
    ''' the minimum wage, and only for workers with a non-blank Referencia.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Function: d_65_HABITACION_
            ' Creado  : 08/julio/2008 - 10:40
            ' Columnas: 65
            ' Se asigna el valor del salario minimo a la variable dblSalarioMinimo

            With mCONCEPTOS
                Dim dblSalarioMinimo As Double
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                If .Item("65").Capturado Then
                    'Capturada o Importada
                    If .Item("65").Cap1 <> 0 Then 'Capturada 
                        .Item("65").Total = .Item("65").Cap1 'Capturada
                    Else
                        .Item("65").Total = 0

                    End If
                Else
                    ' Concepto de descuento por habitación
                    dblSalarioMinimo = gPARAMS02.SalarioMinimoDf
                    ' A Referencia that is empty or all spaces trims to "" and falls into the
                    ' empty branch, which leaves Total as it was.
                    If mTRABAJADOR1.Referencia.Trim = "" Then
                    Else
                        ' Uses the period's day count rather than days worked. With a minimum of
                        ' 100 and a 7-day period, Total = 100 * 0.2 * 7 = 140, whatever the
                        ' worker's own wage.
                        .Item("65").Total = dblSalarioMinimo * 0.2 * mPERIODO1.Dias
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same Capturado-gated rule as 64A for column 65A. When the flag is off, the
    ''' existing Total is kept.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                'Columnas: 65A
                If .Item("65A").Capturado Then
                    'Capturada o Importada
                    If .Item("65A").Cap1 <> 0 Then 'Capturada 
                        .Item("65A").Total = .Item("65A").Cap1 'Capturada
                    Else
                        .Item("65A").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 65B. To let an imported Cap2 amount take effect, Cap1
    ''' must be zero.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then 'Capturada 
                    .Item("65B").Total = .Item("65B").Cap1 'Capturada
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2 '2= Importada
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3 '3= Gafetes
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exempt paid days (65C) work like the other captured slots, except that Cap1 is a count of
    ''' days rather than an amount.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''Function: d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ''Columnas: 65C
            ''Sistema de Pagos en Especie:
            ''Concepto 65C, 65 Habitación Exento

            'I. Fol.8089
            ''Multiplicar por el Imp Diario si el Esquema de Pagos está asignado
            '   y si se captura algún monto.
            'II. Folio 5546
            ''SOLO APLICA SI LOS CONCEPTOS SE DEFINIERON CON PERIODICIDAD DIARIA.
            'PARA EL CASO DE HABITACION SOLO APLICA SI SE UTILIZA EL 
            'SISTEMA DE PAGOS EN ESPECIE.
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("65C").Cap1 <> 0 Then 'Capturada 
                    ' Turns the day count into money with the daily wage: Cap1 = 2 with
                    ' SueldoDiario 300 gives 600. Cap2 and Cap3 are already amounts and are copied
                    ' as they are.
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR1.SueldoDiario 'Capturada
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2 '2= Importada
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3 '3= PAP
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 65D. When Cap1, Cap2 and Cap3 are all zero, nothing
    ''' is written.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then 'Capturada 
                    .Item("65D").Total = .Item("65D").Cap1 'Capturada
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2 '2= Importada
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3 '3= Clases de Inglés
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 65E. A Cap3 amount applies only when both
    ''' higher-priority slots are zero.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then 'Capturada 
                    .Item("65E").Total = .Item("65E").Cap1 'Capturada
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2 '2= Importada
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3 '3= Otras Deducciones
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 65F. Total stays unchanged when no slot holds a
    ''' value.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then 'Capturada 
                    .Item("65F").Total = .Item("65F").Cap1 'Capturada
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2 '2= Importada
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3 '3= Tarjeta de Salud
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 65G. Cap1 overrides both imported and derived
    ''' amounts.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("65G").Cap1 <> 0 Then 'Capturada 
                    .Item("65G").Total = .Item("65G").Cap1 'Capturada
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2 '2= Importada
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3 '3= Uniforme
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 65H. Total is untouched when every slot is zero.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then 'Capturada 
                    .Item("65H").Total = .Item("65H").Cap1 'Capturada
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2 '2= Importada
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3 '3= Poblado Apoyo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same Capturado-gated rule as 64A for column 65I. Only Cap1 is consulted.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                'Columnas: 65I
                If .Item("65I").Capturado Then
                    'Capturada o Importada
                    If .Item("65I").Cap1 <> 0 Then 'Capturada 
                        .Item("65I").Total = .Item("65I").Cap1 'Capturada
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same Capturado-gated rule as 64A for column 65J. Only Cap1 is consulted.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                'Columnas: 65J
                If .Item("65J").Capturado Then
                    'Capturada o Importada
                    If .Item("65J").Cap1 <> 0 Then 'Capturada 
                        .Item("65J").Total = .Item("65J").Cap1 'Capturada
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 66A, ignoring the Capturado flag.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then 'Capturada 
                    .Item("66A").Total = .Item("66A").Cap1 'Capturada
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2 '2= Importada
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3 '3= Curso de Inglés
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 66B. An earlier Total survives when all slots are
    ''' zero.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then 'Capturada 
                    .Item("66B").Total = .Item("66B").Cap1 'Capturada
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2 '2= Importada
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3 '3= Curso de Francés
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 66C, with Cap1 taking priority over Cap2 and Cap3.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then 'Capturada 
                    .Item("66C").Total = .Item("66C").Cap1 'Capturada
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2 '2= Importada
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3 '3= Descuento Calzado
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 67. This is separate from the AJUS rounding
    ''' adjustment, which d_AJUS_AJUSTES_ computes on its own.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then 'Capturada 
                    .Item("67").Total = .Item("67").Cap1 'Capturada
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2 '2= Importada
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 68. Total is left untouched when all three slots are
    ''' zero.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then 'Capturada 
                    .Item("68").Total = .Item("68").Cap1 'Capturada
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2 '2= Importada
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3 '3= Descuento por Ventas
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero precedence for 69. Any non-zero Cap1, including a negative one,
    ''' wins.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then 'Capturada 
                    .Item("69").Total = .Item("69").Cap1 'Capturada
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2 '2= Importada
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3 '3= Otros Descuentos
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ALDEVIA-AUMENTOS"

    ''' <summary>
    ''' Non-worked hours. The whole calculation runs only when 79 is flagged Capturado; otherwise
    ''' Total is left as it was. Cap1 holds hours valued at one eighth of the daily wage, Cap2 is a
    ''' direct amount, and zero is written when both are empty.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'I. Fol.8089
            ''Función: d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mTIEMPoEXTRA)
            ''Columnas: 79
            ''1. Multiplicar el Sueldo Diario / 8 * Capturada1 // si la col1 <> 0
            ''2. Capturada2 // si la col1 = 0
            ''3. Cero en otro caso
            'Modificado 11/may/2013
            With mCONCEPTOS.Item("79")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' With SueldoDiario 400 and Cap1 = 3 hours, Total = 400 / 8 * 3 = 150. The
                        ' / operator gives a fractional result, so 1.5 hours gives 75.
                        .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap1 '1. Multiplicar el Sueldo Diario / 8 * Capturada1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function

#End Region

    'El AJUS AJUSTE DE SUELDO NETO  
    ' se toma sobre TOTA en el caso de los que cobran en efectivo
    ' y sobre CHEQ para los que cobran en cheque
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rounds the net pay down to a whole amount and books the removed fraction, plus the
        ' worker's AJUSTE_anterior, as concept AJUS. TipoPago is trimmed and upper-cased before it
        ' is compared with "EFECTIVO"; any other value, including an empty one, takes the CHEQ
        ' branch.
        Try
            ''Function: d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ''Columnas: TOTA, CHEQ, DEDU, AJUS (27/11/2006)
            ''  si mTRABAJADOR.TipoPago = "Efectivo" . . . se trunca el total de efectivo
            ''  si mTRABAJADOR.TipoPago <> "Efectivo" . . . se trunca el total de cheque
            'modificado folio 4207
            Dim dblTOTA As Integer
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero: TOTA 1234.75 plus
                    ' AJUSTE_anterior 0.40 gives 1235.15, which becomes 1235. A sum outside the
                    ' Int32 range makes Convert.ToInt32 throw, and the catch is reached before any
                    ' total is written.
                    dblTOTA = Convert.ToInt32(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    'AJUSTE DE SUELDO NETO en el caso de los que cobran en efectivo
                    .Item("AJUS").Total = (.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - dblTOTA)
                    ' AJUS has to be computed from the original TOTA before this overwrite; in the
                    ' example AJUS = 1235.15 - 1235 = 0.15. For a negative sum such as -3.7,
                    ' truncation gives -3 and AJUS becomes -0.7.
                    .Item("TOTA").Total = dblTOTA
                    ' The fraction is added to DEDU, so each call adds another amount. The method
                    ' therefore needs TOTA and DEDU to hold their final values when it runs, and
                    ' it is meant to run once per calculation.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Applies the same truncation to CHEQ for non-cash payments. TOTA is not
                    ' changed in this branch, and DEDU still receives the fraction.
                    dblTOTA = Convert.ToInt32(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = (.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - dblTOTA)
                    .Item("CHEQ").Total = dblTOTA
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

End Class
