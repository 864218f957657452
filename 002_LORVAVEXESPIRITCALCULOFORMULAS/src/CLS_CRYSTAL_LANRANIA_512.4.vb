' Payroll perception formulas, each working on one concept of the concept collection: it takes the
' amount from captured values (Cap1, Cap2, Cap3) or computes it from worker, period and global
' parameters, then splits it into Exento and Gravado. Most formulas also add their amount to an
' accumulator concept, PGR1 or PGR2, with +=, so each should run once per calculation or the
' accumulator counts the amount again. Several formulas read day concepts (DNOM, DVIG, DAUS,
' DPEND, DIAST) that must already hold their totals. Shared state is the global gPARAMS02
' parameter set and the dbTIPOSINTEGRACION table. Exceptions are caught inside each formula and
' only shown in a message box.
Imports System.Windows.Forms
Imports NS_CALCULO_PERCEPCIONES.FORMULAS
Imports CLS_CONCEPTO = LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CONCEPTO
Imports CLS_COLLECTION_CONCEPTOS = LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_COLLECTION_CONCEPTOS
Imports CLS_SALDO_SEM1 = LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_SALDO_SEM1
Imports CLS_SALDOS_COLLECTION = LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_SALDOS_COLLECTION
Imports CLS_PERIODO = LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_PERIODO
Imports CLS_TRABAJADORc = LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_TRABAJADORc
Imports CLS_TIEMPoEXTRA_COLLECTION = LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_TIEMPoEXTRA_COLLECTION
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ' FORMULA : p_27B_AYUDA_GASOLINA_ 
    '-----------------------------------------------------------------------------------------------------------------
    ' DESCRIPCION
    '-----------------------------------------------------------------------------------------------------------------
    ' Calcular la percepcion -AYUDA DE GASOLINA-
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO:10335 
    ' DESCRIPCION  : CALCULO DE NOMINA SP177
    '-----------------------------------------------------------------------------------------------------------------
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Results are written into the concepts of mCONCEPTOS; the function itself returns
        ' nothing, and the worker and period arguments are not read here.
        Try
            With mCONCEPTOS
                ' Total is not reset first, so when 27B is not captured it keeps whatever Total it
                ' already had and that value is still added to PGR1.
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' The full amount goes to the PGR1 accumulator because this perception has no
                ' exempt part.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0.0#
                ' With Exento forced to 0, Gravado always equals Total.
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            ' Any exception in the block is shown and swallowed, so the caller carries on with
            ' whatever values the concepts hold at that point; every formula below ends the same
            ' way.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ' FORMULA : p_27D_AYUDA_TRANSPORTE_ 
    '-----------------------------------------------------------------------------------------------------------------
    ' DESCRIPCION
    '-----------------------------------------------------------------------------------------------------------------
    ' Calcular la percepcion -AYUDA DE TRANSPORTE-
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO:10335 
    ' DESCRIPCION  : CALCULO DE NOMINA SP177
    '-----------------------------------------------------------------------------------------------------------------
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : Dim oPER = mPERIODO
                ' Unlike 27B, Total is cleared first, so a concept that is not captured
                ' contributes 0 to PGR1 instead of a leftover value.
                .Item("27D").Total = 0.0#
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0.0#
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ' FORMULA : p_27E_UTILES_ESCOLARES_ 
    '-----------------------------------------------------------------------------------------------------------------
    ' DESCRIPCION
    '-----------------------------------------------------------------------------------------------------------------
    ' Calcular la percepcion -UTILES ESCOLARES-
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO:10335 
    ' DESCRIPCION  : CALCULO DE NOMINA SP177
    '-----------------------------------------------------------------------------------------------------------------
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : Dim oPER = mPERIODO
                ' Cleared first so that when the concept is not captured it adds 0 to PGR1.
                .Item("27E").Total = 0.0#
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0.0#
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ' FORMULA : p_28_AYUDA_DEFUNCION_ 
    '-----------------------------------------------------------------------------------------------------------------
    ' DESCRIPCION
    '-----------------------------------------------------------------------------------------------------------------
    ' Calcular la percepcion -AYUDA DE DEFUNCION-
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO:10335 
    ' DESCRIPCION  : CALCULO DE NOMINA SP177
    '-----------------------------------------------------------------------------------------------------------------
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : Dim oPER = mPERIODO
                ' Reset to 0 so that a concept that is not captured adds nothing to PGR1; when
                ' captured, Cap1 is the amount paid.
                .Item("28").Total = 0.0#
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0.0#
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 29 from Cap1 when captured, otherwise 0, adds it in full to PGR1 and makes it
    ''' fully taxable.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : Dim oPER = mPERIODO
                ' Cleared first, so running this formula again gives the same Total, though PGR1
                ' still receives it once per call.
                .Item("29").Total = 0.0#
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0.0#
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-amount pattern as concept 29, applied to concept 29B: Cap1 when captured,
    ''' otherwise 0, added whole to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : Dim oPER = mPERIODO
                .Item("29B").Total = 0.0#
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0.0#
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works on the same concept 29 as p_29_BONO_ but ignores Capturado and does not reset Total.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2 and Cap3 becomes Total; when all three are 0,
                ' Total keeps its previous value.
                If .Item("29").Cap1 <> 0.0# Then .Item("29").Total = .Item("29").Cap1 _
                Else If .Item("29").Cap2 <> 0.0# Then .Item("29").Total = .Item("29").Cap2 _
                Else If .Item("29").Cap3 <> 0.0# Then .Item("29").Total = .Item("29").Cap3
                ' Whatever Total ended up as is added to PGR1, including a value left over from
                ' earlier.
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0.0#
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ' FORMULA : p_30_AGUINALDO_ 
    '-----------------------------------------------------------------------------------------------------------------
    ' DESCRIPCION
    '-----------------------------------------------------------------------------------------------------------------
    ' Calcular el Aguinaldo requerimiento 6839 se agrega lo de la factura o finiquito de liquidacion
    ' Requerimiento 8234 , liquidaciones Enero sin solicitar factura ( Se cambia el ISSSTE por SP154 )
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO:11152
    ' DESCRIPCION  :  Se cambia la formula de aguinaldos quincenales ahora toma en cuenta id de la tabla
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO:11152
    ' DESCRIPCION  :  Se cambia la formula de aguinaldos Semanales ahora toma en cuenta id de la tabla
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO: 20951
    ' DESCRIPCION  : Se cambia el tope de aguinaldo y se agrega el tema de eximir aguinaldo proporcional
    '-----------------------------------------------------------------------------------------------------------------
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Aguinaldo with an exemption that is reduced by what was already exempted in the year,
        ' read from the annual concept EX30 in mANUALES.
        Try
            ' When captured, Cap1 counts days and is multiplied by the daily salary, while Cap2 is
            ' a ready amount; Cap1 takes precedence if both are non-zero.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0.0# Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0.0# Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0.0#
                End If
            Else
                ' When not captured, Cap1 is still read as days; with Cap1 = 0 the Total is 0.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'Importe a eximir aguinaldo
            Dim vEXIMIR30 As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'Validacion esta exento total
            If CStr(vEXIMIR30) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then vEXIMIR30 = 0.0# Else vEXIMIR30 -= mANUALES.Item("EX30").AcumuladoAnual

            'Validar negativos
            vEXIMIR30 = IIf(vEXIMIR30 <= 0.0#, 0, vEXIMIR30)

            ' For example, UMA_Diario 100 gives a ceiling of 3000; with 1000 already exempt the
            ' remainder is 2000, so a Total of 2500 gives EX30 2000, Exento 2000, Gravado 500, and
            ' PGR2 grows by 500.
            If mCONCEPTOS.Item("30").Total > vEXIMIR30 Then
                mCONCEPTOS.Item("EX30").Total = vEXIMIR30
                ' Only the taxable excess goes into PGR2; the exempt part is kept separately in
                ' EX30.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = vEXIMIR30
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The whole amount fits under the remaining exemption, so EX30 equals Total and
                ' PGR2 grows by 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Aguinaldo for the regular payroll: either a captured amount or a proportion of days
        ' worked from the integration table, with an exemption capped at 30 daily units.
        Try
            With mCONCEPTOS : Dim oTRB = mTRABAJADOR : Dim oPER = mPERIODO

                ' The daily base is UMA or minimum wage, chosen by Exento_UMA.
                Dim vIMPORTE_EXENTO30 As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' This ceiling is not reduced by amounts already exempted in the year.
                Dim vIMPORTEEXIMIRANUAL As Double = vIMPORTE_EXENTO30 * 30.0#
                '******REQUERIMIENTO 9812 SE AGREGO EL CANCELAR ESPACIOS EN BLANCO PORQUE NO JALABA LA CUENTE DE DIAS DEL AGUINALDO    
                Dim DIASDELMES As Integer = DateTime.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))
                ' Here Cap1 is read as an amount, not as days as in p_30_AGUINALDO_.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' The test is strict, but when Total equals the ceiling the other branch gives
                    ' the same split, with all of it exempt and Gravado 0.
                    If vIMPORTEEXIMIRANUAL > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.0#
                    Else
                        .Item("30").Exento = vIMPORTEEXIMIRANUAL
                        .Item("30").Gravado = .Item("30").Total - vIMPORTEEXIMIRANUAL
                    End If
                    ' EX30 mirrors the exempt part; this formula does not add anything to PGR2.
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    '******REQUERIMIENTO 12729 SE AGREGO LA VALIDACION DE PAGO CONFIANZA (9 DE 31 DIAS)
                    Dim vBanderaConfianza As Integer = 0
                    ' One extra day is paid only when all five conditions hold: a 31-day month by
                    ' the period's start date, a period category starting with Q, the period
                    ' closes the month, the worker type starts with C, and the PagoConfianza
                    ' parameter is on.
                    If DIASDELMES = 31 And Mid(oPER.Categoria, 1, 1) = "Q" And oPER.IsMesFin = True And Mid(oTRB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        vBanderaConfianza = 1
                    End If
                    ' Completed years of service, and one is added. The result has to match
                    ' the antiguedad column of dbTIPOSINTEGRACION exactly or no row is found.
                    Dim xvegsolper = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The filter is built by concatenation and matches both columns as strings, so
                    ' the row must have exactly that worker type and years value.
                    Dim drListaint = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xvegsolper & "'")
                    ' These stay at 0 when no row is found, which makes the aguinaldo Total 0.
                    Dim Adias_aguinaldo As Integer
                    Dim Atotal_aguinaldo As Double
                    If drListaint.Length > 0 Then
                        ' A null dias_aguinaldo cannot convert to Integer and would raise an
                        ' exception, which ends in the catch handler.
                        Adias_aguinaldo = drListaint(0)("dias_aguinaldo")
                        ' VB's / is floating division, so 15 days gives 15/365 ≈ 0.0411 rather
                        ' than 0.
                        Atotal_aguinaldo = Adias_aguinaldo / 365

                    End If
                    '********FIN DE REQUERIMIENTO 10748
                    .Item("30").Cap1 = Atotal_aguinaldo
                    ' For example, a factor of 15/365, DNOM 15, DPEND 0 and the extra day give 16
                    ' × 0.0411 ≈ 0.6575, times a daily salary of 500 ≈ 328.77.
                    .Item("30").Total = (Atotal_aguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + vBanderaConfianza)) * oTRB.SueldoDiario
                    ' Exento is the smaller of Total and the 30-unit ceiling, and Gravado is the
                    ' rest.
                    If vIMPORTEEXIMIRANUAL > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.0#
                    Else
                        .Item("30").Exento = vIMPORTEEXIMIRANUAL
                        .Item("30").Gravado = .Item("30").Total - vIMPORTEEXIMIRANUAL
                    End If

                    ' EX30 carries the exempt amount forward for the annual accumulation read by
                    ' p_30_AGUINALDO_.
                    .Item("EX30").Total = .Item("30").Exento
                End If



            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ' FORMULA : p_31_PTU_PAGO_ 
    '-----------------------------------------------------------------------------------------------------------------
    ' DESCRIPCION
    '-----------------------------------------------------------------------------------------------------------------
    ' Calcula la Percepcion por pago de P.T.U.
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO:6842 
    ' DESCRIPCION  : SE AGREGA EL EXIMIR Y EL GRAVAR
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO: 9603
    ' DESCRIPCION  : SE MODIFICA LA FORMULA DEL IMSS PARA QUE TOME LOS VALORES DEL CONCEPTO 35 PARA EL TOPE Y DIAS    
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO PENDIENTE : 10229
    ' DESCRIPCION  : CALCULO DE NOMINA 
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO: 20951
    ' DESCRIPCION  : Se cambia el tope de aguinaldo y se agrega el tema de eximir aguinaldo proporcional
    '-----------------------------------------------------------------------------------------------------------------
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Profit-sharing payment with an exemption of 15 daily units per payment; no annual
        ' accumulation is taken into account.
        Try
            With mTRABAJADOR : Dim oPER As CLS_PERIODO = mPERIODO : With mCONCEPTOS
                ' When not captured, Total is left as it was, so it must already hold the amount
                ' to split.
                If .Item("31").Capturado Then
                    ' The first non-zero of Cap1, Cap2 and Cap3 is used; all three at 0 gives a
                    ' Total of 0.
                    If .Item("31").Cap1 <> 0.0# Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0.0# Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0.0# Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0.0#
                    End If
                End If

                ' For example, UMA_Diario 100 gives 1500, so a Total of 4000 becomes Exento 1500,
                ' Gravado 2500, and PGR2 grows by 2500.
                Dim vEXIMIR31 As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                If .Item("31").Total > vEXIMIR31 Then
                    .Item("EX31").Total = vEXIMIR31
                    ' PGR2 receives only the taxable excess, while EX31 keeps the exempt part.
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = vEXIMIR31
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' At or under the ceiling everything is exempt and PGR2 grows by 0.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With : End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ' FORMULA : p_31A_GRATIFICACION_ESPECIAL_ 
    '-----------------------------------------------------------------------------------------------------------------
    ' DESCRIPCION
    '-----------------------------------------------------------------------------------------------------------------
    ' Calcular la percepcion -GRATIFICACION ESPECIAL-
    '-----------------------------------------------------------------------------------------------------------------
    ' REQUERIMIENTO: 10463
    ' DESCRIPCION  : SE AGREGA LA GRATIFICACION ESPECIAL PARA EL SECTOR ADMINISTRATIVO SOLO PARA EL PERSONAL DE BASE 
    '-----------------------------------------------------------------------------------------------------------------
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Special bonus taken from Cap1 when captured; Total is not cleared, so a value that is
        ' not captured keeps its prior amount.
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                ' The whole amount is added to PGR1 and is fully taxable.
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0.0#
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Retirement gratuity taken from Cap1, or Cap2 if Cap1 is 0, when captured; otherwise
        ' Total keeps its prior value.
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0.0# Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0.0# Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0.0#
                    End If
                End If
                ' Unlike the other fully taxable perceptions in this class, the amount is added to
                ' PGR2, not PGR1.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0.0#
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Punctuality bonus, either captured or computed from parameters and paid days, capped at
        ' the daily unit times DNOM; this formula adds nothing to PGR1 or PGR2.
        Try
            With mCONCEPTOS : Dim oTRB As CLS_TRABAJADORc = mTRABAJADOR
                ' The daily unit is UMA when the concept's AplicaUma is exactly "SI", otherwise
                ' minimum wage.
                Dim oUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim oSDM_DIF As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '*** REQ 10232
                Dim odnom As Double = mCONCEPTOS.Item("DNOM").Total
                ' The cap is one daily unit per payroll day; for example, 100 × 15 days gives
                ' 1500.
                Dim stua As Double = oUMA * odnom

                With .Item("40")
                    ' Captured amounts take the first non-zero of Cap1, Cap2 and Cap3 and skip the
                    ' cap.
                    If .Capturado Then
                        If .Cap1 <> 0.0# Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0.0# Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0.0# Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0#
                        End If
                    Else
                        ' *** APARTADO CORREGIDO *** 
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' The proportional amount is daily unit × percentage × days in
                                ' force minus absences, so absences lower it day by day.
                                .Total = oUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                ' A fixed amount per payroll, not scaled by absences.
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                ' When no parameter of the pair is positive, Total keeps its
                                ' previous value.
                                .Total = oUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                'REQUERIMIENTO 10232 - CALCULO DE NOMINA => FALTAS
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        '******************* MODIFICACIONES REQ 12465      
                        If .Total >= stua Then .Total = stua
                    End If
                    ' The bonus is treated as fully taxable here, with no exemption.
                    .Exento = 0.0#
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ' REQUERIMIENTO NUEVO: 13840
    ' DESCRIPCION : Premio de puntualidad A nuevo
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
            , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Second punctuality bonus with fixed amounts per company and position prefix, added to
        ' PGR1 and fully taxable.
        Try
            With mCONCEPTOS : Dim oTRB As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences minus the DIAST days, clamped at 0; any positive remainder cancels
                    ' the bonus for company 001.
                    Dim RDIFAUSENCIA As Double = CDbl(.Item("DAUS").Total) - CDbl(.Item("DIAST").Total)
                    RDIFAUSENCIA = IIf(RDIFAUSENCIA < 0.0#, 0, RDIFAUSENCIA)

                    ' Mid returns a shorter string for short keys instead of failing, so a
                    ' position key shorter than the prefix simply does not match.
                    If oTRB.ClaveCompania.Trim = "001" And Mid(oTRB.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300.0#
                    End If

                    If oTRB.ClaveCompania.Trim = "001" And Mid(oTRB.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200.0#
                    End If

                    ' The test is on a two-character prefix, so any position starting with 32
                    ' matches; it cannot overlap the 188 and 187 cases.
                    If oTRB.ClaveCompania.Trim = "001" And Mid(oTRB.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200.0#
                    End If

                    ' Runs after the amounts are set so that the absence rule overrides them; for
                    ' example, DAUS 2 and DIAST 1 leave 1, and the 300 becomes 0.
                    If oTRB.ClaveCompania.Trim = "001" And (Mid(oTRB.ClavePuesto.Trim, 1, 3) = "188" Or Mid(oTRB.ClavePuesto.Trim, 1, 2) = "32" Or Mid(oTRB.ClavePuesto.Trim, 1, 3) = "187") Then
                        If RDIFAUSENCIA > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If

                    ' Company 005 at branch 012 has no absence rule; when no company rule matches,
                    ' Total keeps its previous value.
                    If oTRB.ClaveCompania.Trim = "005" And oTRB.ClaveSucursal.Trim = "012" And Mid(oTRB.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100.0#
                    End If


                End If
                ' Whatever Total holds, including a leftover value, is added to PGR1.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0.0#
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    '******REQUERIMIENTO 15894 NOMINA PREMIO DE PUNTUALIDAD Y ASISTENCIA SE AGREGO EL TOPE UMA
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Attendance bonus with the same structure and cap as p_40_PremioPuntualidad, using the
        ' Asistencia parameters; nothing is added to PGR1 or PGR2.
        Try
            With mCONCEPTOS : Dim oTRB As CLS_TRABAJADORc = mTRABAJADOR
                Dim oUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim oSDM_DIF As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '*** REQ 10232
                Dim odnom As Double = mCONCEPTOS.Item("DNOM").Total
                ' The cap is the daily unit times DNOM and applies only to the computed amount,
                ' not to captured ones.
                Dim stua As Double = oUMA * odnom
                With .Item("41")
                    If .Capturado Then
                        If .Cap1 <> 0.0# Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0.0# Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0.0# Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0#
                        End If
                    Else
                        ' *** APARTADO CORREGIDO ***
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' For category C the proportional Cp is preferred over the fixed Cc
                            ' amount.
                            If gPARAMS02.PremioAsistenciaCp > 0.0# Then
                                .Total = oUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0.0# Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' For other categories Sc is checked before Sp, the reverse of the
                            ' punctuality formula, so when both are set the per-15-days Sc amount
                            ' wins.
                            If gPARAMS02.PremioAsistenciaSc > 0.0# Then
                                'REQUERIMIENTO 10232 CALCULO DE NOMINA => FALTAS
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0.0# Then
                                ' Daily unit × percentage × (DVIG − DAUS); with no positive
                                ' parameter, Total keeps its previous value.
                                .Total = oUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        '******************* MODIFICACIONES REQ 12465     
                        If .Total >= stua Then .Total = stua
                    End If
                    ' Fully taxable, Exento 0.
                    .Exento = 0.0#
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


End Class
