' Computes payroll concept amounts for one worker and one period. Each method reads the capture
' fields (Capturado, Cap1, Cap2, Cap3) and day totals from the concept collection, sets a
' concept's Total, and then splits it into Exento and Gravado. The collection is keyed by concept
' code and is changed in place, and every method returns Nothing, so results travel only through
' that collection. Several methods add into running entries such as PGR1 and EXEN with +=, and
' others read day entries or other concepts' Exento. The values those entries hold on entry, and
' the order of calls, therefore decide the final figures. Each method catches its own exceptions
' and shows them in a message box rather than rethrowing, which leaves in place whatever it had
' already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO.CALCULO.OBJETOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

#Region "PROPIEDADES PUBLICAS"
    '------------------------------------------Propiedades Publicas
    'PROPIEDADES PUBLICAS--------------------------------------------------------------------------------------------------
    'GENERAR Y MOSTRAR LISTOS PARA IMPRIMIR

#End Region

#Region "PROPIEDADES PRIVADAS"
    '------------------------------------------Propiedades Privadas
    'PROPIEDADES PRIVADAS---------------------------------------------------------------------------------------------------
#End Region

#Region "RAZONES DE CAMBIO (CHANGE LOG)"
    '-----RAZONES DE CAMBIO (CHANGE LOG)-------------------------------------------------------------------------------------
    '-24/ENE/2008 CAPTURA COMO CONFIDENCIAL LIMITES Y SE AGREGA PRIMA DOMINICAL (HORIZONTAL INSTITUTO DOS, HORIZONTAL INSTITUTO TRES)
    '-18/FEB/2008 PRIMA DOMINICAL: SOLO SE PAGA PRIMA DOMINCAL A CONFIANZA.	GRABACION SE ELIMINA EL EVENTO CLICK 
    '                  DEL BOTON BTN_REPORT Y SE DEJA FUNCIONANDO DIRECTAMENTE DENTRO DE BTN_GENERAR, SE DEFINEN VARIABLES PUBLICAS P_PERIODO,P_TIPONOMINA.
    '27/FEBRERO/2008 - SE AGREGA ALTA CON QUINCENA 02 Y 23 PARA VACANTES
    '13 AGO 2010, ENVIADO, SE AGREGA PRIMA VACACIONAL SOBRE PROPORCION DE VACACIONES
#End Region

#Region "CATALOGOS Y CONCEPTOS GENERALES"
    '------------------------------LOS CATALOGOS GENERALES Y CONCEPTOS GENERALES se cargan desde MOD_TABLAS
    ' 13 DIC 2016
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Of these locals, only MINIMO, MAXIMO, SumaExentos and P_PERIODO take part in the
        ' calculation below.
        Dim dEXENTO As Double, dTOTAL As Double, dMINIMO As Double, dTOPE As Double
        Dim mINCENTIVO As CLS_INCENTIVO_COLLECTION = Nothing, ConceptosAutomaticos As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim MINIMO As Double, MAXIMO As Double, SumaExentos As Double
        Dim P_PERIODO As CLS_PERIODO
        Try
            p_10C_HORAS_EXTRAS_FIJAS_ = Nothing
            P_PERIODO = mPERIODO
            ConceptosAutomaticos = mCONCEPTOS
            With mTRABAJADOR
                ' When 10C is not captured, the method changes nothing: 10C, EX10 and EXEN keep
                ' the values they came in with.
                If ConceptosAutomaticos("10C").Capturado Then  'SI ES DOBLE o TRIPLE o FIJO '2DO CAMBIO
                    ' Cap1 counts units paid at twice a seventh of the daily salary. For example,
                    ' Cap1 = 3 with SueldoDiario = 700 gives 3 * 100 * 2 = 600.
                    ConceptosAutomaticos("10C").Total = ConceptosAutomaticos("10C").Cap1 * (.SueldoDiario / 7) * 2
                    ConceptosAutomaticos("10C").Exento = 0
                    ConceptosAutomaticos("10C").Gravado = 0
                    ' Both the full-exemption test and the cap use the minimum that
                    ' GetSalarioMinimo_ returns for this worker and period. The cap, MAXIMO, is
                    ' five times that minimum.
                    MINIMO = GetSalarioMinimo_(mTRABAJADOR, P_PERIODO)
                    MAXIMO = MINIMO * 5
                    If ConceptosAutomaticos("10C").Total <> 0 Then
                        'Se pagarán exentas 5 veces el S.M.D.F.
                        If .SueldoDiario <= MINIMO Then
                            ' A worker earning no more than the minimum gets the whole Total as
                            ' Exento, with no cap applied.
                            ConceptosAutomaticos("10C").Exento = ConceptosAutomaticos("10C").Total
                            ConceptosAutomaticos("10C").Gravado = 0
                        Else
                            ' Above the minimum, half of Total is Exento up to MAXIMO. With MINIMO
                            ' = 100, MAXIMO is 500. A Total of 600 gives Exento 300 and Gravado
                            ' 300, while a Total of 1200 has a half of 600 above 500, so it gives
                            ' Exento 500 and Gravado 700.
                            If ConceptosAutomaticos("10C").Total / 2 <= MAXIMO Then
                                ConceptosAutomaticos("10C").Exento = ConceptosAutomaticos("10C").Total / 2
                                ConceptosAutomaticos("10C").Gravado = ConceptosAutomaticos("10C").Total / 2
                            Else
                                ConceptosAutomaticos("10C").Exento = MAXIMO
                                ConceptosAutomaticos("10C").Gravado = ConceptosAutomaticos("10C").Total - MAXIMO
                            End If
                            'CONTROL DE TOPES DE CONCEPTOS EXENTOS
                            SumaExentos = ConceptosAutomaticos("10").Exento + ConceptosAutomaticos("17").Exento + ConceptosAutomaticos("18").Exento
                            ' The Exento values of concepts 10, 17 and 18 are read as they stand
                            ' at this moment, so they only count if those concepts were computed
                            ' earlier on the same collection. When their sum exceeds MAXIMO, 10C
                            ' loses its exemption completely and all of Total becomes Gravado.
                            If SumaExentos > MAXIMO Then
                                ConceptosAutomaticos("10C").Exento = 0
                                ConceptosAutomaticos("10C").Gravado = ConceptosAutomaticos("10C").Total - ConceptosAutomaticos("10C").Exento
                            End If
                        End If
                        'SOLO MOSTRAR
                        ConceptosAutomaticos("EX10").Total += ConceptosAutomaticos("10C").Exento
                        ConceptosAutomaticos("EXEN").Total += ConceptosAutomaticos("10C").Exento
                        'MUESTRAN CALCULOS EN REPORTE
                    End If
                End If
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    '11 DIC 2016 p_12_COMPENSACION_SALARIO_
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only the local alias below is used. The passed collection is the one that gets modified.
        Dim mCONCEPTOSAUTO As CLS_COLLECTION_CONCEPTOS = Nothing
        Try
            p_12_COMPENSACION_SALARIO_ = Nothing
            mCONCEPTOSAUTO = mCONCEPTOS
            'SI EXISTE CONCEPTO PARA EL TRABAJADOR PARA CALCULO EXENTO Y GRAVADO
            With mTRABAJADOR
                ' When 12 is not captured, Total keeps whatever value it already held, and that
                ' value is still added to PGR1 and treated as fully Gravado.
                If mCONCEPTOSAUTO("12").Capturado Then
                    mCONCEPTOSAUTO("12").Total = mCONCEPTOSAUTO("12").Cap1
                End If
                ' PGR1 accumulates across all concepts that add to it, so the running entry grows
                ' with each call made on the same collection.
                mCONCEPTOSAUTO("PGR1").Total += mCONCEPTOSAUTO("12").Total
                mCONCEPTOSAUTO("12").Exento = 0
                ' Exento is forced to zero, so Gravado always equals Total for this concept.
                mCONCEPTOSAUTO("12").Gravado = mCONCEPTOSAUTO("12").Total - mCONCEPTOSAUTO("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    '31 OCT 2008
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ConceptosAutomaticos As CLS_COLLECTION_CONCEPTOS = Nothing, mCONCEPTO As CLS_CONCEPTO = Nothing, mSALDO As CLS_SALDOS = Nothing
        Dim dDIAS_VIGENTES As Double = 0, DIAS_PERIODO As Integer = 0
        Dim DIAS_VACACIONES As Double = 0, DIAS_VACADEVUELTAS As Double = 0
        Dim DIAS_PRIMA_VACACIONAL As Double = 0, SUELDO_BASE As Double = 0
        Dim MINIMO As Double, MAXIMO As Double, dAUS As Double, dVAC As Double, dDiasOrdinarios As Double
        Dim dDIASTOTALES As Double, dANIOS As Integer, dNetoVac As Double, dTOTAL As Double, dExento As Double
        Dim PERCEPCIONES As Double, COMPENSACIONES As Double, mRegistroSolo As Boolean = False, TotalTrabajo As Double
        Dim dDPTO As Double, dDPUE As Double, dSEPD As Double, COMPCAPTURADA As Boolean = False, DIAS_PERIODOSYS As Integer
        Dim PERCEPCIONESNETA As Double, dTopeMensual As Double, dPORCENTAJE As Double, dTOPE As Double
        Dim arHORAExtras As System.Data.DataRow(), varHoraExtra As Boolean
        Try
            p_13_COMPENSACION_EJECUTIVA_ = Nothing
            With mPERIODO
                With mTRABAJADOR
                    ConceptosAutomaticos = mCONCEPTOS
                    ' Unlike the other concepts, this one takes the minimum from
                    ' gPARAMS02.SalarioMinimoDf rather than from GetSalarioMinimo_ for the worker.
                    MINIMO = gPARAMS02.SalarioMinimoDf
                    DIAS_PERIODOSYS = mPERIODO.Dias
                    dTOTAL = 0
                    ' Total is zeroed before any test. For a company key outside the list below,
                    ' 13 therefore ends at zero, and Exento and Gravado are left untouched.
                    ConceptosAutomaticos("13").Total = dTOTAL
                    '&& NUEVO CALCULO 31 DICIEMBRE 2004 
                    If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Or .ClaveCompania.Trim = "003" Or .ClaveCompania.Trim = "004" Or .ClaveCompania.Trim = "005" Then
                        ' A captured nonzero Cap1 is used directly as the amount. A captured zero
                        ' Cap1 with Cap3 = 1 asks for the automatic calculation. Any other
                        ' captured state yields zero, and an uncaptured concept also goes to the
                        ' automatic calculation.
                        If mCONCEPTOS("13").Capturado Then
                            If mCONCEPTOS("13").Cap1 <> 0 Then
                                mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                                dTOTAL = mCONCEPTOS("13").Total
                            ElseIf mCONCEPTOS("13").Cap3 = 1 Then
                                mRegistroSolo = True
                            Else
                                dTOTAL = 0
                                mCONCEPTOS("13").Total = dTOTAL
                            End If
                        Else
                            mRegistroSolo = True
                        End If
                        If mRegistroSolo = True Then
                            ' Finds the worker's rows in gdtDATOsEXTRAS. Only the first match's
                            ' COMP_EJECUTIVA flag is used, and a DBNull flag, or no row at all,
                            ' counts as False.
                            arHORAExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                            varHoraExtra = False
                            If arHORAExtras.Length > 0 Then
                                varHoraExtra = IIf(Not IsDBNull(arHORAExtras(0).Item("COMP_EJECUTIVA")), arHORAExtras(0).Item("COMP_EJECUTIVA"), False)
                            End If
                            If varHoraExtra = True Then
                                ' Wrapping both the configured list (with spaces removed) and the
                                ' key in commas makes the search match whole keys only. For
                                ' example, the list "A1, B2" becomes ",A1,B2," and the key B is
                                ' searched as ",B,", which does not match. An excluded department
                                ' or position leaves right away, with Total already zeroed and
                                ' Exento and Gravado not set.
                                If mTRABAJADOR.ClaveDepartamento.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") > 0 Then Exit Function
                                If mTRABAJADOR.ClavePuesto.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") > 0 Then Exit Function
                                ' This first sum is replaced by the assignment at the next dVAC
                                ' line. The value actually used is DVIG + DVAC + DIASC + DPEND -
                                ' DAUS + DIASO.
                                dVAC = ConceptosAutomaticos("DVIG").Total + ConceptosAutomaticos("DVAC").Total + ConceptosAutomaticos("SEPD").Total
                                dDPTO = ConceptosAutomaticos("DVAC").Total + ConceptosAutomaticos("DIASC").Total + ConceptosAutomaticos("DPEND").Total
                                ' dExento here holds the DAUS day total, which is subtracted from
                                ' the day count. It is not an exempt amount.
                                dExento = ConceptosAutomaticos("DAUS").Total
                                dVAC = ConceptosAutomaticos("DVIG").Total + dDPTO - dExento
                                dVAC += ConceptosAutomaticos("DIASO").Total
                                ' A negative day count, which happens when absences exceed the
                                ' other days, is clamped to zero, so the amount cannot go
                                ' negative.
                                If dVAC <= 0 Then dVAC = 0

                                dPORCENTAJE = 0.13

                                ' The cap simplifies to MINIMO * 1.3 per day. With MINIMO = 100
                                ' and 15 days the cap is 1950.
                                dTOPE = (MINIMO * 10.0 * 30.0 * 0.13) / 30.0 * dVAC

                                ' The amount is 13% of the daily salary per day, then capped. With
                                ' SueldoDiario = 1200 and 15 days, 1200 * 0.13 * 15 = 2340, which
                                ' is cut to the cap of 1950.
                                dTOTAL = .SueldoDiario * 0.13 * dVAC
                                If dTOTAL > dTOPE Then dTOTAL = dTOPE
                                ' The computed amount is also stored in Cap2, so it stays visible
                                ' next to the capture fields.
                                ConceptosAutomaticos("13").Cap2 = dTOTAL
                                ConceptosAutomaticos("13").Total = dTOTAL
                            End If
                        End If
                        ' This concept is wholly Gravado. In the captured branch dTOTAL equals
                        ' Cap1, and in the zeroing branch it is 0.
                        ConceptosAutomaticos("13").Exento = 0
                        ConceptosAutomaticos("13").Gravado = dTOTAL
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
e:      Exit Function
    End Function
    '11 DIC 2016 p_13A_COMPENSACION_EJECUTIVA_
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSAUTO As CLS_COLLECTION_CONCEPTOS = Nothing
        Try
            p_13A_COMPENSACION_EJECUTIVA_ = Nothing
            mCONCEPTOSAUTO = mCONCEPTOS
            'SI EXISTE CONCEPTO PARA EL TRABAJADOR PARA CALCULO EXENTO Y GRAVADO
            With mTRABAJADOR
                ' When 13A is not captured, the existing Total is kept and still added to PGR1.
                If mCONCEPTOSAUTO("13A").Capturado Then
                    mCONCEPTOSAUTO("13A").Total = mCONCEPTOSAUTO("13A").Cap1
                End If
                mCONCEPTOSAUTO("PGR1").Total += mCONCEPTOSAUTO("13A").Total
                mCONCEPTOSAUTO("13A").Exento = 0
                mCONCEPTOSAUTO("13A").Gravado = mCONCEPTOSAUTO("13A").Total - mCONCEPTOSAUTO("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ' 11 DIC 2016 p_14_COMPENSACION_RENTA_
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSAUTO As CLS_COLLECTION_CONCEPTOS = Nothing
        Try
            p_14_COMPENSACION_RENTA_ = Nothing
            mCONCEPTOSAUTO = mCONCEPTOS
            'SI EXISTE CONCEPTO PARA EL TRABAJADOR PARA CALCULO EXENTO Y GRAVADO
            With mTRABAJADOR
                ' Unlike its neighbours, this method tests for a nonzero Cap1 instead of
                ' Capturado. A captured zero therefore leaves the previous Total in place.
                If mCONCEPTOSAUTO("14").Cap1 <> 0 Then
                    mCONCEPTOSAUTO("14").Total = mCONCEPTOSAUTO("14").Cap1
                End If
                mCONCEPTOSAUTO("PGR1").Total += mCONCEPTOSAUTO("14").Total
                mCONCEPTOSAUTO("14").Exento = 0
                mCONCEPTOSAUTO("14").Gravado = mCONCEPTOSAUTO("14").Total - mCONCEPTOSAUTO("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    '31 FEB 2008 ojo, se modifica el calculo de asistencie y puntualidad de turnos dobles
    '12 DIC 2016 p_15_TURNOS_DOBLES_
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ConceptosAutomaticos As CLS_COLLECTION_CONCEPTOS
        Try
            p_15_TURNOS_DOBLES_ = Nothing
            ConceptosAutomaticos = mCONCEPTOS
            'DETERMINAMOS CUANTAS PERCEPCIONES SON EXENTAS, Y CUANTAS GRAVADAS
            If ConceptosAutomaticos("15").Capturado Then  'SI ES DOBLE o TRIPLE o FIJO '2DO CAMBIO
                If ConceptosAutomaticos("15").Cap1 <> 0 Then
                    ConceptosAutomaticos("15").Total = ConceptosAutomaticos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    ConceptosAutomaticos("15").Total = 0
                End If
            Else 'SI NO ES CAPTURADO SI SE CALCULAN EN SISTEMA
                'NODO HORAS EXTRAS DOBLES
                ConceptosAutomaticos("15").Total = ConceptosAutomaticos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            ' Cap2 is added as a flat amount on top of the day-based figure, in either branch.
            ConceptosAutomaticos("15").Total += ConceptosAutomaticos("15").Cap2
            ConceptosAutomaticos("PGR1").Total += ConceptosAutomaticos("15").Total
            ' The whole amount is Gravado, and all of it is added to PGR1 just above.
            ConceptosAutomaticos("15").Exento = 0
            ConceptosAutomaticos("15").Gravado = ConceptosAutomaticos("15").Total - ConceptosAutomaticos("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    '11 FEB 2011 Ago 2015, Deducción devolucion de fonacot
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ConceptosAutomaticos As CLS_COLLECTION_CONCEPTOS
        Try
            p_16_DEVOLUCION_FONACOT_ = Nothing
            With mTRABAJADOR
                ConceptosAutomaticos = mCONCEPTOS
                'DETERMINAMOS CUANTAS PERCEPCIONES SON EXENTAS, Y CUANTAS GRAVADAS
                If ConceptosAutomaticos("16").Capturado Then
                    If ConceptosAutomaticos("16").Cap1 <> 0 Then
                        ConceptosAutomaticos("16").Total = ConceptosAutomaticos("16").Cap1 * .SueldoDiario
                    Else
                        ConceptosAutomaticos("16").Total = ConceptosAutomaticos("16").Cap2
                    End If
                End If
                ' This concept is entirely Exento and, unlike the compensations around it, is not
                ' added to PGR1.
                ConceptosAutomaticos("16").Exento = ConceptosAutomaticos("16").Total
                ConceptosAutomaticos("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ' 11 DIC 2016 p_16A_COMPENSACION_GRATIFICACION_
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSAUTO As CLS_COLLECTION_CONCEPTOS = Nothing
        Try
            p_16A_COMPENSACION_GRATIFICACION_ = Nothing
            mCONCEPTOSAUTO = mCONCEPTOS
            'SI EXISTE CONCEPTO PARA EL TRABAJADOR PARA CALCULO EXENTO Y GRAVADO
            With mTRABAJADOR
                ' A captured Cap1 replaces Total, and Cap2 is then added in every case. With Cap1
                ' = 1000 and Cap2 = 200, Total is 1200.
                If mCONCEPTOSAUTO("16A").Capturado Then
                    mCONCEPTOSAUTO("16A").Total = mCONCEPTOSAUTO("16A").Cap1
                End If
                mCONCEPTOSAUTO("16A").Total += mCONCEPTOSAUTO("16A").Cap2
                mCONCEPTOSAUTO("PGR1").Total += mCONCEPTOSAUTO("16A").Total
                mCONCEPTOSAUTO("16A").Exento = 0
                mCONCEPTOSAUTO("16A").Gravado = mCONCEPTOSAUTO("16A").Total - mCONCEPTOSAUTO("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    ' 11 DIC 2016 p_16B_COMPENSACION_TEMPORAL_
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSAUTO As CLS_COLLECTION_CONCEPTOS = Nothing
        Try
            p_16B_COMPENSACION_TEMPORAL_ = Nothing
            mCONCEPTOSAUTO = mCONCEPTOS
            'SI EXISTE CONCEPTO PARA EL TRABAJADOR PARA CALCULO EXENTO Y GRAVADO
            With mTRABAJADOR
                ' This uses the same pattern as 16A: a captured Cap1 sets Total, Cap2 is always
                ' added, and the result goes to PGR1 as fully Gravado.
                If mCONCEPTOSAUTO("16B").Capturado Then
                    mCONCEPTOSAUTO("16B").Total = mCONCEPTOSAUTO("16B").Cap1
                End If
                mCONCEPTOSAUTO("16B").Total += mCONCEPTOSAUTO("16B").Cap2
                mCONCEPTOSAUTO("PGR1").Total += mCONCEPTOSAUTO("16B").Total
                mCONCEPTOSAUTO("16B").Exento = 0
                mCONCEPTOSAUTO("16B").Gravado = mCONCEPTOSAUTO("16B").Total - mCONCEPTOSAUTO("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    '28 Julio 2006 Capturado festivos Sindicales
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSAUTO As CLS_COLLECTION_CONCEPTOS = Nothing
        Try
            p_17B_FESTIVO_SINDICAL_ = Nothing
            mCONCEPTOSAUTO = mCONCEPTOS
            With mTRABAJADOR
                ' This uses the same pattern as 16A. When 17B is not captured, Total plus Cap2
                ' carries forward, so calling this twice on one collection adds Cap2 again.
                If mCONCEPTOSAUTO("17B").Capturado Then
                    mCONCEPTOSAUTO("17B").Total = mCONCEPTOSAUTO("17B").Cap1
                End If
                mCONCEPTOSAUTO("17B").Total += mCONCEPTOSAUTO("17B").Cap2
                mCONCEPTOSAUTO("PGR1").Total += mCONCEPTOSAUTO("17B").Total
                mCONCEPTOSAUTO("17B").Exento = 0
                mCONCEPTOSAUTO("17B").Gravado = mCONCEPTOSAUTO("17B").Total - mCONCEPTOSAUTO("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is the number of days, paid double, and Cap2 is a flat addition. Half of Total may be
    ''' Exento, capped at five times the minimum for fewer than 2 days and ten times for 2 or more.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ConceptosAutomaticos As CLS_COLLECTION_CONCEPTOS, MINIMO As Double, P_PERIODO As CLS_PERIODO
        Try
            p_17_FESTIVOTRABAJADO_ = Nothing
            ConceptosAutomaticos = mCONCEPTOS
            P_PERIODO = mPERIODO
            MINIMO = GetSalarioMinimo_(mTRABAJADOR, P_PERIODO)
            With mTRABAJADOR
                ' Total is rebuilt from scratch on every call. For example, Cap1 = 1, SueldoDiario
                ' = 400 and Cap2 = 0 give 800.
                ConceptosAutomaticos("17").Total = ConceptosAutomaticos("17").Cap1 * .SueldoDiario * 2 + ConceptosAutomaticos("17").Cap2
                ' The full Total, before the Exento split, is added to PGR1.
                ConceptosAutomaticos("PGR1").Total += ConceptosAutomaticos("17").Total
                ConceptosAutomaticos("17").Exento = 0
                'CALCULO EXENTO TIPO S.F.
                If ConceptosAutomaticos("17").Cap1 < 2 Then
                    'SI EL MONTO GRATIFICADO ES MENOR DEL MINIMO MULTIPLICADO POR 5 ENTONCES 
                    If ConceptosAutomaticos("17").Total / 2 > MINIMO * 5 Then 'Se pagarán exentas 5 veces el S.M.D.F.
                        'EXENTO ES  GANADO X S.M.DE ESA ZONA
                        ConceptosAutomaticos("17").Exento = MINIMO * 5
                    Else
                        ' Example with MINIMO = 100: a Total of 800 has a half of 400, which is
                        ' within 500, so Exento is 400. With Cap1 = 3 the Total is 2400, its half
                        ' of 1200 exceeds 1000, and Exento becomes 1000.
                        ConceptosAutomaticos("17").Exento = ConceptosAutomaticos("17").Total / 2
                    End If
                ElseIf ConceptosAutomaticos("17").Total / 2 > MINIMO * 10 Then
                    ConceptosAutomaticos("17").Exento = MINIMO * 10
                Else
                    ConceptosAutomaticos("17").Exento = ConceptosAutomaticos("17").Total / 2
                End If

                ' EX17 is assigned rather than accumulated, so it always reflects only this call.
                ConceptosAutomaticos("EX17").Total = ConceptosAutomaticos("17").Exento
                ConceptosAutomaticos("17").Gravado = ConceptosAutomaticos("17").Total - ConceptosAutomaticos("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The rules are the same as for concept 17: Cap1 days paid double plus Cap2, with half of
    ''' Total as Exento, capped at 5 times the minimum below 2 days and 10 times at 2 or more.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ConceptosAutomaticos As CLS_COLLECTION_CONCEPTOS, P_PERIODO As CLS_PERIODO, MINIMO As Double
        Try
            p_18_DESCANSOTRABAJADO_ = Nothing
            ConceptosAutomaticos = mCONCEPTOS
            P_PERIODO = mPERIODO
            MINIMO = GetSalarioMinimo_(mTRABAJADOR, P_PERIODO)
            With mTRABAJADOR
                ' Total is rebuilt on every call, so repeating the call does not compound it.
                ' PGR1, however, does accumulate.
                ConceptosAutomaticos("18").Total = ConceptosAutomaticos("18").Cap1 * .SueldoDiario * 2 + ConceptosAutomaticos("18").Cap2
                ConceptosAutomaticos("PGR1").Total += ConceptosAutomaticos("18").Total
                ConceptosAutomaticos("18").Exento = 0
                'CALCULO EXENTO TIPO S.F.
                If ConceptosAutomaticos("18").Cap1 < 2 Then
                    'SI EL MONTO GRATIFICADO ES MENOR DEL MINIMO MULTIPLICADO POR 5 ENTONCES
                    If ConceptosAutomaticos("18").Total / 2 > MINIMO * 5 Then 'Se pagarán exentas 5 veces el S.M.D.F..
                        'PARA QUE NO PAGUE IMSS 
                        'EXENTO ES  GANADO X S.M.DE ESA ZONA
                        ConceptosAutomaticos("18").Exento = MINIMO * 5
                    Else
                        ConceptosAutomaticos("18").Exento = ConceptosAutomaticos("18").Total / 2
                    End If
                ElseIf ConceptosAutomaticos("18").Total / 2 > MINIMO * 10 Then
                    ConceptosAutomaticos("18").Exento = MINIMO * 10
                Else
                    ConceptosAutomaticos("18").Exento = ConceptosAutomaticos("18").Total / 2
                End If

                ' Like EX17, EX18 is overwritten rather than added to. Concept 10C later reads
                ' 18's Exento, so this method must run first for that check to see it.
                ConceptosAutomaticos("EX18").Total = ConceptosAutomaticos("18").Exento
                ConceptosAutomaticos("18").Gravado = ConceptosAutomaticos("18").Total - ConceptosAutomaticos("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    '10 OCT.2008 YA SE CALCULO LA PRIMA DOMINICAL SOLO LA AUTORIZA EL USUARIO
    '27 Febrero 2006 MOD. ALTAS EN DÍAS 2 Y 23 DE CADA MES SE MODIFICA MINIMO.
    '12 Enero 2007 PORQUE TODAVIA NO ESTA OTRO CALC DE S M. CAMBIO MIN. POR GETMINIMO EN EL CALC. PRIMADOMINICA.
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ConceptosAutomaticos As CLS_COLLECTION_CONCEPTOS, MINIMO As Double, P_PERIODO As CLS_PERIODO
        Dim DH As Double
        Try
            p_19_PRIMA_DOMINICAL_ = Nothing
            P_PERIODO = mPERIODO
            With mTRABAJADOR
                ConceptosAutomaticos = mCONCEPTOS
                'EN ENTRADAS DE BAJA O BAJAS, SI EXISTEN FALTAS,FALTAS INJUST,INCAPACIDADES, O VACAC. NO SE PAGA LA PRIMA
                DH = ConceptosAutomaticos("DVIG").Total - ConceptosAutomaticos("DAUS").Total
                If DH <> 0 Then
                    ' Branch priority is Cap3 first, then Cap2, then Cap1. A concept that is
                    ' captured but has all three fields at zero passes this test and then matches
                    ' no branch.
                    If ConceptosAutomaticos("19").Cap1 <> 0 Or ConceptosAutomaticos("19").Cap2 <> 0 Or _
                     ConceptosAutomaticos("19").Cap3 <> 0 Or ConceptosAutomaticos("19").Capturado Then
                        'CALCULO EN HORAS EXTRAS
                        If ConceptosAutomaticos("19").Cap3 <> 0 Then
                            ' Cap2 gives the days and Cap3 an explicit rate, which takes the place
                            ' of gPARAMS02.PrimaDominical.
                            ConceptosAutomaticos("19").Total = ConceptosAutomaticos("19").Cap2 * .SueldoDiario * ConceptosAutomaticos("19").Cap3
                            MINIMO = GetSalarioMinimo_(mTRABAJADOR, P_PERIODO)
                            ' The exemption is capped at one minimum per day. PGR1 receives only
                            ' the amount above that cap, and receives nothing when Total fits
                            ' under it.
                            If ConceptosAutomaticos("19").Total > MINIMO * ConceptosAutomaticos("19").Cap2 Then
                                ConceptosAutomaticos("EX19").Total = MINIMO * ConceptosAutomaticos("19").Cap2
                                ConceptosAutomaticos("PGR1").Total += ConceptosAutomaticos("19").Total - MINIMO * ConceptosAutomaticos("19").Cap2
                                ConceptosAutomaticos("19").Exento = MINIMO * ConceptosAutomaticos("19").Cap2
                                ConceptosAutomaticos("19").Gravado = ConceptosAutomaticos("19").Total - ConceptosAutomaticos("19").Exento
                            Else
                                ConceptosAutomaticos("EX19").Total = ConceptosAutomaticos("19").Total
                                ConceptosAutomaticos("19").Exento = ConceptosAutomaticos("19").Total
                                ConceptosAutomaticos("19").Gravado = ConceptosAutomaticos("19").Total - ConceptosAutomaticos("19").Exento
                            End If
                        ElseIf ConceptosAutomaticos("19").Cap2 <> 0 Then
                            ' For example, Cap2 = 2, SueldoDiario = 500 and PrimaDominical = 0.25
                            ' give 250. With MINIMO = 100 the cap is 200, so EX19 and Exento are
                            ' 200, Gravado is 50, and PGR1 increases by 50.
                            ConceptosAutomaticos("19").Total = ConceptosAutomaticos("19").Cap2 * .SueldoDiario * gPARAMS02.PrimaDominical
                            MINIMO = GetSalarioMinimo_(mTRABAJADOR, P_PERIODO)
                            If ConceptosAutomaticos("19").Total > MINIMO * ConceptosAutomaticos("19").Cap2 Then
                                ConceptosAutomaticos("EX19").Total = MINIMO * ConceptosAutomaticos("19").Cap2
                                ConceptosAutomaticos("PGR1").Total += ConceptosAutomaticos("19").Total - MINIMO * ConceptosAutomaticos("19").Cap2
                                ConceptosAutomaticos("19").Exento = MINIMO * ConceptosAutomaticos("19").Cap2
                                ConceptosAutomaticos("19").Gravado = ConceptosAutomaticos("19").Total - ConceptosAutomaticos("19").Exento
                            Else
                                ConceptosAutomaticos("EX19").Total = ConceptosAutomaticos("19").Total
                                ConceptosAutomaticos("19").Exento = ConceptosAutomaticos("19").Total
                                ConceptosAutomaticos("19").Gravado = ConceptosAutomaticos("19").Total - ConceptosAutomaticos("19").Exento
                            End If
                        ElseIf ConceptosAutomaticos("19").Cap1 <> 0 Then  'NODO PRIMA DOMINICAL
                            'SI EL TIPO DE TRABAJADOR NO TIENE INCLUIDA A PRIMA DOMINICAL
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then GoTo e
                            'SI EL DEPARTAMENTO DEL TRABAJADOR NO TIENE INCLUIDA A PRIMA DOMINICAL
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then GoTo e
                            'SI EL PUESTO DEL TRABAJADOR NO TIENE INCLUIDA A PRIMA DOMINICAL
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then GoTo e
                            'SI EL DESCANSO DEL TRABAJADOR ES EL DOMINGO YA NO SE LE PAGA PRIMA DOMINICAL
                            If .Descanso1.Trim = "DOMINGO" Or .Descanso2.Trim = "DOMINGO" Then GoTo e
                            ' Cap1 is the day count in this branch. Otherwise the exemption cap
                            ' and PGR1 handling match the Cap2 branch.
                            ConceptosAutomaticos("19").Total = ConceptosAutomaticos("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical
                            MINIMO = GetSalarioMinimo_(mTRABAJADOR, P_PERIODO)
                            If ConceptosAutomaticos("19").Total > MINIMO * ConceptosAutomaticos("19").Cap1 Then
                                ConceptosAutomaticos("EX19").Total = MINIMO * ConceptosAutomaticos("19").Cap1
                                ConceptosAutomaticos("PGR1").Total += ConceptosAutomaticos("19").Total - MINIMO * ConceptosAutomaticos("19").Cap1
                                ConceptosAutomaticos("19").Exento = MINIMO * ConceptosAutomaticos("19").Cap1
                                ConceptosAutomaticos("19").Gravado = ConceptosAutomaticos("19").Total - ConceptosAutomaticos("19").Exento
                            Else
                                ConceptosAutomaticos("EX19").Total = ConceptosAutomaticos("19").Total
                                ConceptosAutomaticos("19").Exento = ConceptosAutomaticos("19").Total
                                ConceptosAutomaticos("19").Gravado = ConceptosAutomaticos("19").Total - ConceptosAutomaticos("19").Exento
                            End If
                        End If
                    End If
                End If
            End With
            ' EX19 is assigned in each computing branch but added to EXEN with +=, so EXEN
            ' accumulates across calls on the same collection.
            ConceptosAutomaticos("EXEN").Total += ConceptosAutomaticos("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
e:      Exit Function
    End Function
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ConceptosAutomaticos As CLS_COLLECTION_CONCEPTOS
        Dim ANTIGUEDAD As Integer
        Dim PrimaVac As Double, SALARIO_MINIMO As Double, dvar As Double
        Try
            p_20_VACACIONES_ = Nothing
            With mTRABAJADOR
                ConceptosAutomaticos = mCONCEPTOS
                ' A captured Cap1 is a number of vacation days. It is also copied to DVAC.Cap1, so
                ' the day count stays consistent with the capture. A captured zero Cap1 takes Cap2
                ' as the amount.
                If ConceptosAutomaticos("20").Capturado Then
                    If ConceptosAutomaticos("20").Cap1 <> 0 Then
                        ConceptosAutomaticos("20").Total = ConceptosAutomaticos("20").Cap1 * .SueldoDiario
                        ConceptosAutomaticos("DVAC").Cap1 = ConceptosAutomaticos("20").Cap1
                    Else
                        ConceptosAutomaticos("20").Total = ConceptosAutomaticos("20").Cap2
                    End If
                Else
                    ' When 20 is not captured, the DVAC day total drives the amount and is
                    ' recorded back into 20.Cap1. With zero DVAC days, Total keeps its prior
                    ' value.
                    If ConceptosAutomaticos("DVAC").Total > 0 Then
                        ConceptosAutomaticos("20").Total = .SueldoDiario * ConceptosAutomaticos("DVAC").Total
                        ConceptosAutomaticos("20").Cap1 = ConceptosAutomaticos("DVAC").Total
                    End If
                End If
                ' The whole amount goes to PGR1 and is Gravado, with no exemption applied.
                ConceptosAutomaticos("PGR1").Total += ConceptosAutomaticos("20").Total
                ConceptosAutomaticos("20").Exento = 0
                ConceptosAutomaticos("20").Gravado = ConceptosAutomaticos("20").Total - ConceptosAutomaticos("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
    '13 AGO 2010, ENVIADO, SE AGREGA PRIMA VACACIONAL SOBRE PROPORCION DE VACACIONES
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Of these locals, PRIMA_VACACIONAL is read from the table but not used in any amount, and
        ' P_Meses, P_Dias and Comp stay unused.
        Dim ConceptosAutomaticos As CLS_COLLECTION_CONCEPTOS, antiguedad As Integer, DIAS_VACACIONES As Integer, irow As System.Data.DataRow()
        Dim P_Meses As Integer, P_Dias As Integer, DIAS_MESES As Integer, Comp As String, PRIMA_VACA As Double, PRIMA_VACACIONAL As Double
        Try
            ConceptosAutomaticos = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    'DETERMINAMOS LAS VACACIONES A PAGAR SEGUN CALCULO PROPORCIONAL DEL TRABAJADOR
                    Dim Mes As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    DIAS_MESES = 0
                    ' One extra day is counted only when all five conditions hold together: a
                    ' 31-day month, a period Categoria starting with Q, IsMesFin set, a worker
                    ' type starting with C, and PagoConfianza enabled.
                    If Mes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then  'SI ES TIPO MENSUAL C=MENSUAL CAALCULO DE VACACIONES HY DIAS ANTES COMPLETO
                        DIAS_MESES += 1
                    End If
                    ' Completed years of service, plus one. A hire in December with the period
                    ' ending the next January gives 0 + 1 = 1.
                    antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the entitlement row for the worker's type and seniority. Only the
                    ' first matching row is used. When no row matches, every value stays zero and
                    ' 20A ends at zero.
                    irow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                    DIAS_VACACIONES = 0 : PRIMA_VACACIONAL = 0 : PRIMA_VACA = 0
                    If irow.Length > 0 Then
                        DIAS_VACACIONES = irow(0).Item("dias_vacaciones")
                        PRIMA_VACACIONAL = irow(0).Item("porcentaje_prima")
                        ' This is the vacation entitlement spread over a year. For example, 12
                        ' days gives 12 / 365 per day, and the division yields a Double even
                        ' though both operands are Integer.
                        PRIMA_VACA = DIAS_VACACIONES / 365
                    End If
                    'AGO2016
                    ConceptosAutomaticos("21").Cap1 = PRIMA_VACA
                    ConceptosAutomaticos("21").Capturado = True

                    ConceptosAutomaticos("20A").Cap1 = PRIMA_VACA
                    ' Days worked (DNOM + DPEND + the extra month-end day) times the per-day ratio
                    ' times the daily salary. With 12 days of entitlement, 15 DNOM days, 0 DPEND
                    ' days, 1 extra day and SueldoDiario = 365, the amount is 12 / 365 * 16 * 365
                    ' = 192.
                    ConceptosAutomaticos("20A").Total = PRIMA_VACA * (ConceptosAutomaticos("DNOM").Total + ConceptosAutomaticos("DPEND").Total + DIAS_MESES) * mTRABAJADOR.SueldoDiario

                    ' The proportional amount is wholly Gravado and, unlike concept 20, is not
                    ' added to PGR1.
                    ConceptosAutomaticos("20A").Exento = 0
                    ConceptosAutomaticos("20A").Gravado = ConceptosAutomaticos("20A").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CONCEPTOS ESPECIFICOS"
    '------------------------------LOS CATALOGOS ESPECIFICOS Y CONCEPTOS ESPECIFICOS se cargan desde ESPECIFICOS---------------
    '------------------------------LOS RECUADROS DEBEN SER CARGADOS DESDE GENERAL Y ESPECIFICOS
    '------------------------------LOS CALCULOS DEBEN SER CARGADOS DESDE ESPECIFICO
#End Region

#Region "FUNCIONES PRIVADAS"
    '------------------------------Aqui van las funciones Privadas
#End Region

#Region "FUNCIONES UTILERIAS"
    '------------------------------Aqui van las funciones utilerias
    '------------------------------Convertir numeros a letras
#End Region

End Class
End Namespace
