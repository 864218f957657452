Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports VB = Microsoft.VisualBasic
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

    ''' <summary>
    ''' Attendance bonus A: copied to 53E, added to PGR1 and fully taxable. Any error only shows a
    ''' message box, and the calculation goes on with whatever was set before the failure.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'PREMIO ASISTENCIA A
            With mCONCEPTOS
                'INGRESO LA OPERACION MANUAL
                If .Item("41A").Capturado Then
                    ' Cap2 wins when nonzero; otherwise Cap1 is used, even when it is zero.
                    If IIf(.Item("41A").Cap2 = 0, False, True) Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                'se agrega validacion para el psto de encargadita v3.2.0.33
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' Characters 5 to 7 of the trimmed position key select the month-end addition
                    ' for company 012; a key shorter than 5 characters matches none. The groups do
                    ' not overlap, so at most one amount is added on top of the existing Total,
                    ' e.g. 200 + 100 = 300 for "605".
                    If VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total = .Item("41A").Total + 100
                    End If

                    If VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total = .Item("41A").Total + 150
                    End If

                    If VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total = .Item("41A").Total + 80
                    End If
                End If
                'se agrega un consepto de bancos para que pueda trabajar con las incapacidades (pago a bancos )
                .Item("53E").Total = .Item("41A").Total
                'se requiere para que no se vaya al ISN
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'ASISTENCIA PERFECTA
            With mCONCEPTOS
                'SE PAGARA SI LO CAPTURARON
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    'if no viene capturado es porque es la compania 005 dif a 05 tambien
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        ' For company 005, branch 005 with nothing captured, the amount is the
                        ' captured Cap1 of concept 40B. Other uncaptured employees keep the
                        ' existing Total.
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                'se requiere para que no se vaya al ISN
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'PREMIO ASISTENCIA DE PRODUCTIVIDAD
            With mCONCEPTOS
                'MANUAL
                If .Item("41C").Capturado Then
                    ' Cap1 holds days, so 2 days at a daily salary of 350 gives 700.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' 40B mirrors 41C and is fully taxable.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    Dim lFALTAS As Double
                    ' This applies only to company 002, factor category "S", types SNA or SPA, and
                    ' departments 304 or 1022. Others keep the existing Totals of 41C and 40B.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        'se pagara si no tiene faltas y no tiene retardos
                        lFALTAS = .Item("DAUS").Total - .Item("DIASO").Total
                        ' Any tardy, or any nonzero difference between DAUS and DIASO (negative
                        ' included), cancels the bonus.
                        If lFALTAS <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                'se requiere para que no se vaya al ISN
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'PREMIO DE PRODUCTIVIDAD
                If .Item("41D").Capturado Then
                    ' When not captured, the existing Total is kept, still added to PGR1 and fully
                    ' taxed.
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                'se requiere para que no se vaya al ISN
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'MANUAL
                If .Item("41E").Capturado Then
                    ' When not captured, the existing Total is kept and fully taxed.
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                'se requiere para que no se vaya al ISN
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    'APLICA PARA EL TIPO DE NOMINA NORMAL
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim cFACTOR As Double
        Dim cDIAS_ADICIONALES As Double = 0
        Dim cFALTAS As Double = 0
        Try
            Dim lImporteMensual As Double
            Dim lImporteAnualMaximo As Double
            With mPERIODO
                Dim lIMSS_UMA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim lIMSS_UMA_RANGO As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                'PRR = DIAS PRIMAS VACAIONALES
                Dim lPRV As Double = mCONCEPTOS.Item("DVAC").Total

                'EN EL CASO DE NOMINA DE FINIQUITO SE VAN A ANULAR LAS PRIMAS VACACIONALES
                If (MOD_CALCULO = "F") Then lPRV = 0

                ' The monthly cap per counted day is base × 30 × 10 × 0.13 / 30, which is 1.3
                ' times the daily base. With a base of 100 the factor is 3900 and each counted day
                ' adds 130.
                cFACTOR = (lIMSS_UMA * 30 * 10 * 0.13)
                ' The cap grows with the days paid in the period. With a base of 100 and 15
                ' counted days, the contribution is capped at 1950.
                lImporteMensual = (cFACTOR / 30) * (mCONCEPTOS.Item("DNOM").Total + lPRV + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)
                ' The annual limit uses the Exento_UMA base, which can differ from the AplicaUma
                ' base used for the monthly cap.
                lImporteAnualMaximo = (lIMSS_UMA_RANGO * 30 * 10 * 0.13)
                'RESTO EL ACUMULADO EXENTO ANUAL YA QUE EL EXENTO NO ES MENSUAL
                lImporteAnualMaximo = lImporteAnualMaximo - mANUALES.Item("EX42").AcumuladoMensual
                ' The amount already exempt this year in EX42 is deducted, and what is left never
                ' goes below zero. With a limit of 3900 and 3000 already accumulated, only 900
                ' more can be exempt.
                lImporteAnualMaximo = IIf(lImporteAnualMaximo <= 0, 0, lImporteAnualMaximo)

                Dim lNumDias As Integer = mPERIODO.Dias

                Dim cPORCENTAJE_E As Double

                Dim cFondoFinal As Double
                Dim cFondo As Double
                If Not mCONCEPTOS.Item("42").Capturado Then
                    ' The exclusion lists are searched for ",key,", so every key needs a comma on
                    ' both sides, first and last included. An excluded department or position
                    ' leaves the method before Total, EX42, PSGR and the executive compensation
                    ' are touched.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") = 0 Then
                        'PAGA FONDO DE AHORRO
                        If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") = 0 Then
                            'SI NO TIENE PUESTO EXPECIFICADOD

                            'EN EL CALCULO DE FINIQUITO
                            'PESTAÑA PENDIENTES
                            'USAR DIAS PENDIENTES EN PRIMAS VACACIONALe
                            'PESTAÑA SEPARACION
                            'USAR DIAS DE PRIMAS (solo primas)
                            cFondo = mCONCEPTOS.Item("DVIG").Total + lPRV + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                            'EN LOS PAGO DE DIAS ADICIONALES , SE ENCIENTRAN LOS CONCEPTOS
                            'DIASC
                            'DPEND
                            'SEPD
                            cDIAS_ADICIONALES = lPRV + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                            'SE RESTAN LAS AUSENCIAS EN EL CALCULO
                            cFALTAS = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                            ' This value replaces the one assigned above and is the day count
                            ' actually used. It is DVIG plus vacation-premium, DIASC, DPEND and
                            ' SEPD days, minus absences net of DIASO. Example: 15 + 2 − (3 − 1) =
                            ' 15.
                            cFondo = mCONCEPTOS.Item("DVIG").Total + cDIAS_ADICIONALES - cFALTAS

                            ' The day count stops at zero, so absences beyond the days worked
                            ' cannot make the fund negative.
                            If cFondo <= 0 Then cFondo = 0
                            'FIN DE CALCULO DE DIAS

                            'PORCENTAJE DE APORTACION DE LA EMPRESA
                            cPORCENTAJE_E = gPARAMS02.FondoAhorroSp
                            ' Worker types starting with "S" keep FondoAhorroSp. Any other type,
                            ' including an empty one, uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" Then cPORCENTAJE_E = gPARAMS02.FondoAhorroCp
                            'CALCULO DEL FONDO DE AHORRO SOBRE EL ACUDULADO
                            cFondoFinal = (mTRABAJADOR.SueldoDiario * cFondo * cPORCENTAJE_E)


                            'SE LE ADJUNTA EL FACTOR DE DIAS TRABAJADOS
                            mCONCEPTOS.Item("42").Cap1 = cFondo
                            mCONCEPTOS.Item("42").Total = cFondoFinal

                            'EN NOMINA DE FINIQUITO SE ANULA EL FONDO
                            If (MOD_CALCULO = "F") And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                cFondoFinal = 0
                                mCONCEPTOS.Item("42").Cap1 = cFondoFinal
                                mCONCEPTOS.Item("42").Cap2 = cFondoFinal
                                mCONCEPTOS.Item("42").Cap3 = cFondoFinal
                                mCONCEPTOS.Item("42").Total = cFondoFinal
                                mCONCEPTOS.Item("42").Capturado = False

                            End If

                            ' cFondoFinal is written back into Total at the end of the method, so
                            ' the stored contribution never exceeds lImporteMensual.
                            If cFondoFinal > lImporteMensual Then cFondoFinal = lImporteMensual

                            ' Exempt is the smaller of the capped fund and the annual room left.
                            ' With 500 and 300 left, 300 is exempt and 200 goes to PSGR.
                            If cFondoFinal > lImporteAnualMaximo Then
                                mCONCEPTOS.Item("42").Exento = lImporteAnualMaximo
                            Else
                                mCONCEPTOS.Item("42").Exento = cFondoFinal
                            End If
                        Else
                            Exit Function
                        End If
                    Else
                        Exit Function
                    End If
                Else

                    ' A captured fund comes from Cap1 only. With Cap1 = 0 the fund is 0 whatever
                    ' Cap2 or Cap3 hold.
                    If Not mCONCEPTOS.Item("42").Cap1 = 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        cFondoFinal = mCONCEPTOS.Item("42").Total
                    Else
                        cFondoFinal = 0
                        mCONCEPTOS.Item("42").Total = cFondoFinal
                    End If
                    'EN NOMINA DE FINIQUITO SE ANULA EL FONDO
                    If (MOD_CALCULO = "F") And Not mCONCEPTOS.Item("42").IsFiniquito Then
                        cFondoFinal = 0
                        mCONCEPTOS.Item("42").Cap1 = cFondoFinal
                        mCONCEPTOS.Item("42").Cap2 = cFondoFinal
                        mCONCEPTOS.Item("42").Cap3 = cFondoFinal
                        mCONCEPTOS.Item("42").Total = cFondoFinal
                        mCONCEPTOS.Item("42").Capturado = False

                    End If

                    ' A captured amount is exempt in full; neither the monthly nor the annual cap
                    ' is applied on this path.
                    mCONCEPTOS.Item("42").Exento = cFondoFinal

                End If

                'REGISTRO EL TOTAL DEL FONDO DE AHORRO
                'SE RESTO EL EXCENTO EN ANTERIOR CONCEPTO
                mCONCEPTOS.Item("42").Total = cFondoFinal
                mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                ' PSGR accumulates only the taxable part, Total minus EX42, except for payroll type 6.
                If mPERIODO.TipoNomina <> 6 Then mCONCEPTOS.Item("PSGR").Total = mCONCEPTOS.Item("PSGR").Total + (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)

                'FIN DE CALCULO NORMAL

                'VALIDACION EN CASO DE NOMINA SEPARADA DE PRIMAS NO PAGA UN FONDO DE AHORRO
                If mPERIODO.TipoNomina = 6 Then
                    ' Payroll type 6 zeroes the fund, and PSGR was not increased above.
                    ' The executive deduction below then subtracts nothing.
                    mCONCEPTOS.Item("42").Total = 0
                    mCONCEPTOS.Item("EX42").Total = 0
                    mCONCEPTOS.Item("42").Exento = 0
                    mCONCEPTOS.Item("42").Gravado = 0
                End If


                'REVISO SI TIENE LA COMPENSACION EJECUTIVAC
                'SI ES COMPENSACION EJECUTIVA DEBE TENER INFOTEP Y FONDO DE AHORRO INTEGRADOS EN SU COMPENSACION
                Dim dr() As DataRow
                Dim EsEjecutiva As Boolean
                ' Only company 001 is checked. A missing row or a null COMP_EJECUTIVA counts as
                ' not executive.
                If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                    ' Apostrophes are doubled so the key cannot break the DataTable filter
                    ' expression.
                    dr = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If dr.Length > 0 Then
                        EsEjecutiva = VB.IIf(Not IsDBNull(dr(0).Item("COMP_EJECUTIVA")), dr(0).Item("COMP_EJECUTIVA"), False)
                    End If
                    If EsEjecutiva Then
                        'COMPENSACION EJECUTIVA
                        'PUEDE SER QUE NO AFECTE EJECUTIVOS QUE NO LO TIENE COMO COMPENSACION
                        If mCONCEPTOS.Item("13").Total > 0 Then
                            'qui de la compensacion se le resta el fondo
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("42").Total
                            ' Concept 13 is reduced by the fund total as it stands after the type
                            ' 6 check, and whatever remains is fully taxable.
                            mCONCEPTOS.Item("13").Exento = 0
                            mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                        End If


                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    'APLICA PARA EL TIPO DE NOMINA NORMAL
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcep As CLS_CONCEPTO
            mConcep = mCONCEPTOS.Item("42A")
            ' The first nonzero of Cap1, Cap2 and Cap3 is used, and all zero gives 0. When not
            ' captured, the existing Total stays.
            If mConcep.Capturado Then
                If Not mConcep.Cap1 = 0 Then
                    mConcep.Total = mConcep.Cap1
                ElseIf Not mConcep.Cap2 = 0 Then
                    mConcep.Total = mConcep.Cap2
                ElseIf Not mConcep.Cap3 = 0 Then
                    mConcep.Total = mConcep.Cap3
                Else
                    mConcep.Total = 0
                End If

            End If
            ' Exento and Gravado both stay 0, even for a nonzero interest.
            mConcep.Exento = 0
            mConcep.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'CALCULO VALES DE GASOLINA..SE CAPTURA SIEMPRE CUANDO .. ..
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                ' Vouchers are added to PGR1 and fully taxable.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    'PAGO DE FONDO DE AHORRO AL TRABAJADOR
    'TIPO NORMAL
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcep As CLS_CONCEPTO
            Dim lCollecManual As CLS_COLLECTION_CONCEPTOS = mANUALES
            mConcep = mCONCEPTOS.Item("44")


            If mConcep.Capturado Then
                If Not mConcep.Cap1 = 0 Then
                    mConcep.Total = mConcep.Cap1
                ElseIf Not mConcep.Cap2 = 0 Then
                    mConcep.Total = mConcep.Cap2
                ElseIf Not mConcep.Cap3 = 0 Then
                    mConcep.Total = mConcep.Cap3
                Else
                    mConcep.Total = 0
                End If
            Else
                ' When not captured, the balance of saldo 54 is paid. With no such saldo the
                ' existing Total stays.
                If Not mSALDOS.Item("54") Is Nothing Then
                    mConcep.Total = mSALDOS.Item("54").Saldo
                End If
            End If
            mConcep.Exento = 0
            mConcep.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    'PAGO DE FONDO DE AHORRO A LA EMPRESA POR PERIODO DE DESEMPLEO
    'TIPO NORMAL
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcep As CLS_CONCEPTO
            Dim lCollecManual As CLS_COLLECTION_CONCEPTOS = mANUALES
            mConcep = mCONCEPTOS.Item("44A")


            If mConcep.Capturado Then
                If Not mConcep.Cap1 = 0 Then
                    mConcep.Total = mConcep.Cap1
                ElseIf Not mConcep.Cap2 = 0 Then
                    mConcep.Total = mConcep.Cap2
                ElseIf Not mConcep.Cap3 = 0 Then
                    mConcep.Total = mConcep.Cap3
                Else
                    mConcep.Total = 0
                End If
            Else
                ' When not captured, the balance of saldo 54A is paid. With no such saldo the
                ' existing Total stays.
                If Not mSALDOS.Item("54A") Is Nothing Then
                    mConcep.Total = mSALDOS.Item("54A").Saldo
                End If
            End If
            mConcep.Exento = 0
            mConcep.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    'APLICA A TODOS LOS TIPOS DE NOMINA
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcep As CLS_CONCEPTO
            ' Concept 43 is also written by p_43_ValesGasolina_, so whichever runs later sets its
            ' Total. When not captured, Total is the annual accumulation of 54 minus half of 71's
            ' Total, e.g. 10000 − 800 / 2 = 9600. Exento and Gravado are not set here.
            mConcep = mCONCEPTOS.Item("43")
            'LA CONDICION DEL TAREGE SERIA EN EL CASO DE LA NOMINA DE FINIQUITO

            If mConcep.Capturado Then
                If Not mConcep.Cap1 = 0 Then
                    mConcep.Total = mConcep.Cap1
                ElseIf Not mConcep.Cap2 = 0 Then
                    mConcep.Total = mConcep.Cap2
                ElseIf Not mConcep.Cap3 = 0 Then
                    mConcep.Total = mConcep.Cap3
                Else
                    mConcep.Total = 0
                End If
            Else
                'se le resta el pago de fondo del minimo en ese calculo
                mConcep.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

            End If


        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    'APLICA A TODOS LOS TIPOS DE NOMINA
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcep As CLS_CONCEPTO
            ' When not captured, Total uses the same formula as the worker side: 54's annual
            ' accumulation minus half of 71's Total. Exento and Gravado are not set here.
            mConcep = mCONCEPTOS.Item("43A")
            'LA CONDICION DEL TAREGE SERIA EN EL CASO DE LA NOMINA DE FINIQUITO

            If mConcep.Capturado Then
                If Not mConcep.Cap1 = 0 Then
                    mConcep.Total = mConcep.Cap1
                ElseIf Not mConcep.Cap2 = 0 Then
                    mConcep.Total = mConcep.Cap2
                ElseIf Not mConcep.Cap3 = 0 Then
                    mConcep.Total = mConcep.Cap3
                Else
                    mConcep.Total = 0
                End If
            Else
                'se le resta el pago de fondo del minimo en ese calculo
                mConcep.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    'APLICA A TODOS LOS TIPOS DE NOMINA
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' A captured entry with all three Cap fields at zero leaves Total unchanged;
                ' elsewhere in this file such an entry becomes 0.
                If .Item("44Z").Capturado Then
                    If Not .Item("44Z").Cap1 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf Not .Item("44Z").Cap2 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf Not .Item("44Z").Cap3 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' This reads 44, 44A and 28 and then zeroes them, so it must run after their
                    ' formulas. Afterwards the amounts appear only once, in 44Z.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                'MANTENGO LOS TOTALES EN NUEVAS VARIABLEs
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

End Class
End Namespace
