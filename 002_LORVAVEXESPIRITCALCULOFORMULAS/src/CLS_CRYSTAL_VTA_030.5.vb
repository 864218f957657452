' Payroll routines that each compute one concept code by reading and writing entries of the shared
' concepts collection, which is keyed by strings such as "41A", "42" or "PGR1". Most routines
' follow one pattern. When the concept is flagged Capturado, a value from Cap1..Cap3 sets Total;
' otherwise a rule based on the worker, the period and other concepts' totals decides it, and
' Exento and Gravado then split that Total. Several routines add into running totals (PGR1, PSGR,
' EX44) or overwrite other concepts (53E, 40B, 13, 44, 44A, 28), so the order of calls and the
' starting value of those accumulators decide the results. Results come back only through the
' changed concept items, since no return value is ever assigned. Exceptions are caught and shown
' in a message box, and anything written before the failure stays in place.
Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.FUNCIONES

Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO
    '******************************************************************************************************************************
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Flags the attendance bonus for company "012" on a period marked as month end, then
        ' copies the result into 53E and adds it into PGR1.
        Try

            With mCONCEPTOS
                ' A captured amount prefers Cap2 when it is nonzero and falls back to Cap1. When
                ' the concept is not captured, Total keeps whatever value it already held before
                ' the fixed bonuses below are added.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
                    ' Characters 5 to 7 of the trimmed ClavePuesto pick the bonus. For example,
                    ' "ABCD605X" yields "605" and adds 100. The three code groups do not overlap,
                    ' so at most one bonus is added.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If


                End If

                ' 53E takes the final 41A total, including any month-end bonus. PGR1 is a running
                ' sum, so calling this routine twice adds 41A twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                ' With Exento fixed at 0, the whole Total is taxable.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' A captured amount uses Cap1 only. Without a capture, only company "005" with
                ' branch "005" gets a value, copied from 40B.Cap1; every other worker keeps the
                ' previous Total.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' A captured 41C is a number of days multiplied by the daily salary. For example,
                ' Cap1 2 with SueldoDiario 300 gives 600. The same amount is mirrored into 40B as
                ' fully taxable.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' Without a capture, the bonus applies only to company "002", factor category
                    ' "S", worker types SNA or SPA, and departments "304" or "1022". Anyone else
                    ' keeps the previous 41C and 40B values.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And
                      mTRABAJADOR.CategoriaFactor = "S" And
                      (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                      (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' The bonus is one day's salary and is lost when DAUS differs from DIASO
                        ' or DIASR is nonzero. For example, DAUS 2 and DIASO 2 with DIASR 0 keeps
                        ' 300, while DAUS 3 and DIASO 2 gives 0.
                        Dim DIF As Double = .Item("DAUS").Total - .Item("DIASO").Total
                        If DIF <> 0 Or .Item("DIASR").Total <> 0 Then .Item("41C").Total = 0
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
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Without a capture, 41D keeps its prior Total. That value is then added into PGR1
                ' and treated as fully taxable.
                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1
                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Same pattern as 41D: a captured Cap1 replaces Total, PGR1 accumulates it, and
                ' nothing is exempt.
                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1
                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' MOD_CALCULO "F" changes two things. It drops DVAC from the day counts, and it clears concept
    ''' 42 entirely unless the concept is marked IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                  ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                  ByVal MOD_CALCULO As String) As Object
        Dim mTOPE_FONDO_EXENTO, VAclienteEXE, VAprecalculoEXE As Double
        Dim mDIAS_NOM_MES_EXT As Integer

        Dim VDSUELDO As Double
        Dim mainternomina As Double
        Dim VFactorFondo As Double
        Dim VAbaseexentadiaria, VAbase_exento_diario As Double
        Dim VAdescontados As Double = 0
        Dim VAaguinaldo As Double = 0
        Try
            With mPERIODO
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                'seleccionar trabajador
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                'asignacion de concepto
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' The daily base for the cap comes from AplicaUma ("SI" selects UMA_Diario), while
                ' the exempt base comes from the boolean Exento_UMA. The two flags are
                ' independent, so the two bases can differ.
                VDSUELDO = CDbl(IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                VAclienteEXE = CDbl(IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                VAaguinaldo = mCONCEPTOS_.Item("DVAC").Total
                If MOD_CALCULO = "F" Then
                    VAaguinaldo = 0
                End If
                ' The cap is 30 × 10 × 13/100 of the daily base, prorated by the days worked. For
                ' example, a base of 100 gives 3900, and with 15 days in total that becomes 3900 /
                ' 30 × 15 = 1950.
                mTOPE_FONDO_EXENTO = VDSUELDO * 30 * 10 * (13 / 100)
                mTOPE_FONDO_EXENTO = mTOPE_FONDO_EXENTO / 30 * (mCONCEPTOS_.Item("DNOM").Total + VAaguinaldo + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total + mCONCEPTOS_.Item("DIASO").Total)

                ' The exempt limit starts from the same formula on the exempt base, minus what
                ' EX42 already accumulated in the month, and never drops below 0. For example,
                ' 3900 − 4000 becomes 0.
                VAprecalculoEXE = VAclienteEXE * 30 * 10 * (13 / 100)
                VAprecalculoEXE = VAprecalculoEXE - mANUALES_.Item("EX42").AcumuladoMensual
                VAprecalculoEXE = CDbl(IIf(VAprecalculoEXE <= 0, 0, VAprecalculoEXE))

                mDIAS_NOM_MES_EXT = mPERIODO_.Dias
                ' A captured amount uses Cap1 as the deduction and makes all of it exempt, with
                ' neither the cap nor the monthly exempt limit applied.
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        VAdescontados = mCONCEPTOS.Item("42").Total
                    Else
                        VAdescontados = 0
                        mCONCEPTOS.Item("42").Total = VAdescontados
                    End If
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        VAdescontados = 0
                        mCONCEPTOS.Item("42").Cap1 = VAdescontados
                        mCONCEPTOS.Item("42").Cap2 = VAdescontados
                        mCONCEPTOS.Item("42").Cap3 = VAdescontados
                        mCONCEPTOS.Item("42").Total = VAdescontados
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    mCONCEPTOS_.Item("42").Exento = VAdescontados
                Else
                    ' The lists are searched with the key wrapped in commas, so "30" cannot match
                    ' ",304,". The lists must therefore hold their keys between commas. A match
                    ' jumps past End Try to NO_CALCULA_FONDO, which leaves 42, EX42, PSGR and 13
                    ' untouched.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR_.ClaveDepartamento.Trim + ",") Then GoTo NO_CALCULA_FONDO
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR_.ClavePuesto.Trim + ",") Then GoTo NO_CALCULA_FONDO
                    mainternomina = mCONCEPTOS_.Item("DVIG").Total + VAaguinaldo + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total
                    ' The days subject to the deduction are DVIG, plus DVAC, DIASC, DPEND and
                    ' SEPD, minus the difference DAUS − DIASO, floored at 0. For example, DVIG 15
                    ' with DAUS 2 and DIASO 1 and the other values at 0 gives 14.
                    VAbaseexentadiaria = VAaguinaldo + mCONCEPTOS_.Item("DIASC").Total + mCONCEPTOS_.Item("DPEND").Total + mCONCEPTOS_.Item("SEPD").Total
                    VAbase_exento_diario = mCONCEPTOS_.Item("DAUS").Total - mCONCEPTOS_.Item("DIASO").Total
                    mainternomina = mCONCEPTOS_.Item("DVIG").Total + VAbaseexentadiaria - VAbase_exento_diario

                    If mainternomina <= 0 Then mainternomina = 0

                    ' A trimmed TipoTrabajador that starts with "S" selects FondoAhorroSp; any
                    ' other value selects FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        VFactorFondo = gPARAMS02.FondoAhorroSp 'factor fondo asimilado 
                    Else
                        VFactorFondo = gPARAMS02.FondoAhorroCp 'factor fondo directo
                    End If
                    ' The deduction is daily salary × days × factor. For example, 200 × 14 × 0.1 =
                    ' 280. Cap1 stores the day count so the days remain visible on the concept.
                    VAdescontados = mTRABAJADOR_.SueldoDiario * mainternomina * VFactorFondo
                    mCONCEPTOS_.Item("42").Cap1 = mainternomina
                    mCONCEPTOS_.Item("42").Total = VAdescontados
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        VAdescontados = 0
                        mCONCEPTOS.Item("42").Cap1 = VAdescontados
                        mCONCEPTOS.Item("42").Cap2 = VAdescontados
                        mCONCEPTOS.Item("42").Cap3 = VAdescontados
                        mCONCEPTOS.Item("42").Total = VAdescontados
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    ' Capping happens after Total was written above, and the capped value replaces
                    ' Total further down. For example, 280 against a cap of 250 becomes 250, and
                    ' with an exempt limit of 200, Exento is 200.
                    If VAdescontados > mTOPE_FONDO_EXENTO Then
                        VAdescontados = mTOPE_FONDO_EXENTO
                    End If
                    If VAdescontados > VAprecalculoEXE Then
                        mCONCEPTOS_.Item("42").Exento = VAprecalculoEXE
                    Else
                        mCONCEPTOS_.Item("42").Exento = VAdescontados
                    End If
                End If
                ' Both branches end here, so Total always equals the possibly capped deduction.
                ' EX42 mirrors the exempt part that was just chosen.
                mCONCEPTOS_.Item("42").Total = VAdescontados
                mCONCEPTOS_.Item("EX42").Total = mCONCEPTOS_.Item("42").Exento

                ' Payroll type 6 clears the concept and leaves PSGR as it was. Otherwise only
                ' the taxable remainder (Total - EX42) goes into PSGR.
                If mPERIODO_.TipoNomina = 6 Then
                    mCONCEPTOS_.Item("42").Total = 0
                    mCONCEPTOS_.Item("EX42").Total = 0
                    mCONCEPTOS_.Item("42").Exento = 0
                    mCONCEPTOS_.Item("42").Gravado = 0
                Else
                    ' Only the taxable remainder goes into PSGR. For example, Total 250 with EX42
                    ' 200 adds 50.
                    mCONCEPTOS_.Item("PSGR").Total += mCONCEPTOS_.Item("42").Total - mCONCEPTOS_.Item("EX42").Total
                End If
                If mTRABAJADOR_.ClaveCompania.Trim = "001" Then
                    'halla los datos del trabajador
                    Dim R() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR_.Clave.Trim.Replace("'", "''") + "'")
                    Dim bandcomp As Boolean = False
                    If R.Length > 0 Then bandcomp = CBool(IIf(Not IsDBNull(R(0)("COMP_EJECUTIVA")), R(0)("COMP_EJECUTIVA"), False))
                    'si existe datos
                    If bandcomp Then
                        'existe comportamiento ejecutivo
                        If mCONCEPTOS_.Item("13").Total > 0 Then
                            ' For workers with this flag, the deduction reduces concept 13, but
                            ' only when 13 is positive. The result can still go negative if 42
                            ' exceeds it, and it is treated as fully taxable.
                            mCONCEPTOS_.Item("13").Total -= mCONCEPTOS_.Item("42").Total
                            mCONCEPTOS_.Item("13").Exento = 0
                            mCONCEPTOS_.Item("13").Gravado = mCONCEPTOS_.Item("13").Total - mCONCEPTOS_.Item("13").Exento
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
' Target of the department and position exclusions. The routine exits here with no further writes.
NO_CALCULA_FONDO:

    End Function

    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Takes the first nonzero of Cap1, Cap2 and Cap3. When the concept is not captured,
            ' Total is left as it was, and the interest is always recorded with both Exento and
            ' Gravado at 0.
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
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function

    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS.Item("44")
                    ' Captured amounts take the first nonzero capture, without changing Exento or
                    ' Gravado.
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
                        'saldo a favor fondo de ahorro empleado
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                            .Exento = .Total
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += .Total
                        End If
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS.Item("44A")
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
                        ' Mirrors 44 using balance "54A", feeding the same EX44 running total.
                        If Not mSALDOS.Item("54A") Is Nothing Then
                            .Total = mSALDOS.Item("54A").Saldo
                            .Exento = .Total
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += .Total
                        End If
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' This routine and p_43_ValesGasolina_ both set concept "43", so whichever runs later
            ' decides its Total.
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
                    ' Without a capture, the liquidation is the yearly accumulation of 54 minus
                    ' half of 71's total. For example, 10000 − 3000 / 2 = 8500. Exento and Gravado
                    ' are not touched here.
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))   'restar saldo liquidado
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' Uses the same formula as 43, also based on concept 54 and half of 71.
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))   'restar saldo liquidado
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' A capture with all three amounts at zero leaves 44Z.Total unchanged.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' The non-captured total sums 44, 44A and 28. For example, 5000 + 5000 + 300
                    ' gives 10300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total

                End If
                ' The source concepts are zeroed even when 44Z was captured, so their amounts
                ' remain only in 44Z. 44Z itself is recorded as neither exempt nor taxable.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function

End Class
