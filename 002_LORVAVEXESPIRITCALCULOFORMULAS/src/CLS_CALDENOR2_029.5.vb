' Computes payroll perception and deduction concepts. Every function reads and updates one shared
' concept collection keyed by code. Each follows the same shape: when a concept is flagged
' Capturado, its Total comes from the Cap fields; otherwise it is derived from worker attributes,
' period flags, gPARAMS02 parameters, saldos or other concepts, and then Exento and Gravado are
' split. Several functions also feed running or mirror concepts such as PGR1, 53E, 40B, EX42, PSGR
' and EX44, so call order matters; p_44Z_LIQFAEMPTRAB_, for example, sums 44, 44A and 28 and then
' clears them. Exceptions are caught per function and shown in a message box, and no function
' returns a value.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports Microsoft.VisualBasic.FileIO
Imports CleanCollectionsAndFiles
Imports LORVAVEX.ESPIRIT.EXTENSIONES
Imports LORVAVEX.ESPIRIT.COL.CLASES
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO
#Region "PERCEPCIONES"
    ''' <summary>
    ''' A captured amount takes Cap2 when it is nonzero and falls back to Cap1 otherwise. A fixed
    ''' bonus by position is then added to whatever Total holds, captured or not. The final Total is
    ''' copied to 53E and added into the PGR1 running total, so each call adds to PGR1 again.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' The bonus applies only to company "012" in a period flagged IsMesFin. The
                ' position code is characters 5 to 7 of the trimmed ClavePuesto: "ABCD610X" gives
                ' "610" and adds 150, while a key shorter than five characters yields an empty
                ' string and matches nothing. The three code groups do not overlap, so at most one
                ' bonus is added.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If
                ' Copied after the bonuses, so 53E carries the full amount including them.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                ' Exento is forced to zero, so Gravado equals Total and the whole amount is
                ' taxable.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            ' The error is reported rather than rethrown, so the calculation continues with
            ' whatever 41A, 53E and PGR1 held when it failed.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured value uses Cap1 only. Otherwise, for company "005" and branch "005", the amount
    ''' is taken from concept 40B's Cap1; for any other worker Total keeps its prior value. Unlike
    ''' 41A, 41C, 41D and 41E, the result is not added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is multiplied by SueldoDiario; for example, Cap1 2 with SueldoDiario 400
    ''' gives 800. In both paths the amount is mirrored into 40B as fully taxable, and 41C is added
    ''' to PGR1 at the end.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The automatic award is one daily salary, only for company "002" workers with
                    ' CategoriaFactor "S", TipoTrabajador SNA or SPA, in department 304 or 1022.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' Any nonzero difference between DAUS and DIASO, or any nonzero DIASR,
                        ' cancels the award. For example, DAUS 2 and DIASO 2 give 0, so the award
                        ' stands if DIASR is also 0.
                        Dim wDias As Double = .Item("DAUS").Total - .Item("DIASO").Total
                        If wDias <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 becomes Total; otherwise Total keeps its prior value. Either way the amount
    ''' is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_41D_PREMIO_PRODUCTIVIDAD_, applied to concept 41E.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the savings fund contribution, capped by a prorated limit and split against a
    ''' monthly exempt limit. When MOD_CALCULO is "F", DVAC days are left out, and unless concept 42
    ''' is IsFiniquito the concept is zeroed and its Capturado flag cleared. After Total and Exento
    ''' are set, it fills EX42 and PSGR, clears 42 for TipoNomina 6, and for workers flagged
    ''' COMP_EJECUTIVA subtracts the contribution from concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim wImporteSueldo As Double = 0
        Dim wImporteEspecie As Double = 0
        Dim wAusencias As Double = 0
        Try
            With mCONCEPTOS
                Dim wSalarioMinimoDF As Double
                ' The daily base for the cap is UMA_Diario when 42's AplicaUma is "SI", otherwise
                ' SalarioMinimoDf. The exempt base is chosen separately by the Exento_UMA flag, so
                ' the two bases can differ.
                wSalarioMinimoDF = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim wGeneral As Double
                Dim wExentoFondo As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                'determinar 13%
                Dim wAguinaldoFondo As Double
                wAguinaldoFondo = .Item("DVAC").Total
                If MOD_CALCULO = "F" Then wAguinaldoFondo = 0
                ' The cap is base × 30 × 10 × 0.13, prorated per day over the paid days. With a
                ' base of 100 this is 3900, or 130 per day, so 15 days cap at 1950.
                wGeneral = wSalarioMinimoDF * 30 * 10 * 0.13
                wGeneral = (wGeneral / 30) * (.Item("DNOM").Total + wAguinaldoFondo + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                ' The exempt limit uses the same formula, minus what EX42 has already accumulated
                ' this month, floored at zero. For example, 3900 with 2500 already exempt leaves
                ' 1400.
                wExentoFondo = wExentoFondo * 30 * 10 * 0.13
                wExentoFondo -= mANUALES.Item("EX42").AcumuladoMensual
                wExentoFondo = IIf(wExentoFondo <= 0, 0, wExentoFondo)
                If mPERIODO.Dias = 0 Then
                End If
                If Not mCONCEPTOS.Item("42").Capturado Then
                    ' The lists are matched with InStr against the key wrapped in commas, so the
                    ' parameter strings must start and end with a comma, for example ",304,1022,".
                    ' A match exits at once and leaves 42, EX42, PSGR and concept 13 untouched.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function
                    Dim wCantidad As Double

                    wCantidad = .Item("DVIG").Total + wAguinaldoFondo + .Item("SEPD").Total + .Item("DPEND").Total
                    ' Days paid are DVIG plus the DVAC, DIASC, DPEND and SEPD days, minus DAUS net
                    ' of DIASO, floored at zero.
                    wImporteEspecie = wAguinaldoFondo + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    wAusencias = .Item("DAUS").Total - .Item("DIASO").Total

                    wCantidad = .Item("DVIG").Total + wImporteEspecie - wAusencias

                    If wCantidad <= 0 Then wCantidad = 0

                    Dim wFondoAhorro As Double
                    ' Only the first character of TipoTrabajador decides the rate: "S" uses
                    ' FondoAhorroSp, and anything else uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        wFondoAhorro = gPARAMS02.FondoAhorroSp
                    Else
                        wFondoAhorro = gPARAMS02.FondoAhorroCp
                    End If
                    ' For example, salary 500 × 15 days × rate 0.13 = 975. Cap1 keeps the day
                    ' count and Total the uncapped amount.
                    wImporteSueldo = mTRABAJADOR.SueldoDiario * wCantidad * wFondoAhorro
                    mCONCEPTOS.Item("42").Cap1 = wCantidad
                    mCONCEPTOS.Item("42").Total = wImporteSueldo
                    ' In "F" mode, a concept not marked IsFiniquito is zeroed and its Capturado
                    ' flag is cleared.
                    If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                        wImporteSueldo = 0
                        mCONCEPTOS.Item("42").Cap1 = wImporteSueldo
                        mCONCEPTOS.Item("42").Cap2 = wImporteSueldo
                        mCONCEPTOS.Item("42").Cap3 = wImporteSueldo
                        mCONCEPTOS.Item("42").Total = wImporteSueldo
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    ' Only wImporteSueldo is capped, and it replaces Total below. Exento is the
                    ' smaller of the capped amount and the remaining exempt limit: 975 against a
                    ' limit of 1400 is exempt in full.
                    If wImporteSueldo > wGeneral Then wImporteSueldo = wGeneral
                    If wImporteSueldo > wExentoFondo Then
                        .Item("42").Exento = wExentoFondo
                    Else
                        .Item("42").Exento = wImporteSueldo
                    End If
                Else
                    ' On the captured path, Cap1 is the amount itself and is fully exempt, with
                    ' neither the cap nor the exempt limit applied. A zero Cap1 yields zero.
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        wImporteSueldo = mCONCEPTOS.Item("42").Total
                    Else
                        wImporteSueldo = 0
                        mCONCEPTOS.Item("42").Total = wImporteSueldo
                    End If
                    If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                        wImporteSueldo = 0
                        mCONCEPTOS.Item("42").Cap1 = wImporteSueldo
                        mCONCEPTOS.Item("42").Cap2 = wImporteSueldo
                        mCONCEPTOS.Item("42").Cap3 = wImporteSueldo
                        mCONCEPTOS.Item("42").Total = wImporteSueldo
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    .Item("42").Exento = wImporteSueldo
                End If
                .Item("42").Total = wImporteSueldo
                ' EX42 mirrors the exempt part and PSGR receives the taxable remainder; for
                ' example, 975 with 700 exempt leaves 275.
                .Item("EX42").Total = .Item("42").Exento
                .Item("PSGR").Total = 0
                .Item("PSGR").Total = .Item("42").Total - .Item("EX42").Total
                ' TipoNomina 6 clears concept 42 and EX42. This runs after PSGR is set, so PSGR
                ' keeps its computed value.
                If mPERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If
                ' Single quotes in the worker key are doubled to form a valid DataTable.Select
                ' literal. Only the first matching row is read, and a DBNull flag counts as False.
                Dim dr As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                Dim wCOMP_EJECUTIVO As Boolean = False
                If dr.Length > 0 Then
                    wCOMP_EJECUTIVO = IIf(Not IsDBNull(dr(0).Item("COMP_EJECUTIVA")),
                                            dr(0).Item("COMP_EJECUTIVA"),
                                            False)
                End If
                ' When the flag is set and concept 13 is positive, the contribution is taken out
                ' of 13, which becomes fully taxable. This runs after the TipoNomina 6 reset, so
                ' in that case nothing is subtracted.
                If wCOMP_EJECUTIVO Then
                    If .Item("13").Total > 0 Then
                        mCONCEPTOS.Item("13").Total -= .Item("42").Total
                        mCONCEPTOS.Item("13").Exento = 0
                        mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured value takes the first nonzero of Cap1, Cap2 and Cap3, or zero; an uncaptured
    ''' concept keeps its prior Total. Exento and Gravado are both set to zero.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DEDUCCIONES"
    ''' <summary>
    ''' A captured value takes the first nonzero of Cap1, Cap2 and Cap3, or zero, and leaves Exento
    ''' and Gravado as they were. Otherwise the saldo "54", when present, becomes Total, is fully
    ''' exempt, and is added into EX44, which 44A also feeds.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            Else
                                If .Cap2 <> 0 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 <> 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            ' Without a "54" saldo the concept is left as it was.
                            If Not mSALDOS.Item("54") Is Nothing Then
                                .Total = mSALDOS.Item("54").Saldo
                                .Exento = .Total
                                .Gravado = 0
                                mCONCEPTOS.Item("EX44").Total += .Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same logic as p_44_DevolucionFondoAhorroTrabajador using saldo "54A". Because both add into
    ''' EX44, it ends up holding the exempt amounts of both.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mTRABAJADOR
                    With mCONCEPTOS.Item("44A")
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            Else
                                If .Cap2 <> 0 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 <> 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            If Not mSALDOS.Item("54A") Is Nothing Then
                                .Total = mSALDOS.Item("54A").Saldo
                                .Exento = .Total
                                .Gravado = 0
                                mCONCEPTOS.Item("EX44").Total += .Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total is concept 54's AcumuladoAnual minus half of 71's Total; for
    ''' example, 10000 and 2000 give 9000. Exento and Gravado are not touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same formula as p_43_LiquidacionFondoAhorroTrabajador, also reading concepts 54 and
    ''' 71, but writes concept 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured cascade has no zero fallback, so when all three Cap fields are zero Total keeps
    ''' its prior value. Otherwise Total is the sum of 44, 44A and 28; for example, 3000 + 2000 +
    ''' 500 = 5500.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With .Item("44Z")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                End If
                            End If
                        End If
                    Else
                        .Total = mCONCEPTOS.Item("44").Total + mCONCEPTOS.Item("44A").Total + mCONCEPTOS.Item("28").Total
                    End If
                End With
                ' The sources are cleared after summing, so only 44Z carries the amount, and this
                ' must run after 44, 44A and 28 are computed. EX44 is not cleared and still holds
                ' the exempt amounts added by 44 and 44A.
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
End Class
