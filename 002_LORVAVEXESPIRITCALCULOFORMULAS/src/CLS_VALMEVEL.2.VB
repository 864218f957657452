#Region "IMPORTACIONES"
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
#End Region

Partial Public Class CLS_VALMEVEL : Implements I_FORMULARIO
#Region "VARIABLES"

#End Region

#Region "PROPIEDADES"

#End Region

#Region "CONSULTAS"

#End Region

#Region "METODOS"

    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                'calcular el monto solo propocionalizar el sueldo
                                Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > mSalarioMinimo * .Item("19").Cap2 Then
                                    .Item("EX19").Total = (mSalarioMinimo * .Item("19").Cap2)
                                    .Item("PGR1").Total += (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap2))
                                    .Item("19").Exento = mSalarioMinimo * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            ElseIf .Item("19").Cap1 <> 0 Then

                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function

                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                'calcular el monto solo propocionalizar el sueldo
                                Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If .Item("19").Total > mSalarioMinimo * .Item("19").Cap1 Then
                                    .Item("EX19").Total = (mSalarioMinimo * .Item("19").Cap1)
                                    .Item("PGR1").Total += (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap1))
                                    .Item("19").Exento = mSalarioMinimo * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If

                            End If

                        End If

                        .Item("EXEN").Total += .Item("EX19").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Cap1 <> 0 Then

                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1

                    ElseIf .Item("20").Cap2 <> 0 Then

                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario

                    ElseIf .Item("20").Cap3 <> 0 Then

                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario

                    ElseIf .Item("DVAC").Total > 0 Then

                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total

                    End If
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("20A").Capturado = True Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If

                Else

                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total

                End If

                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("21").Capturado = True Then


                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then

                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mLimiteExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("21").Capturado = True Then

                            If .Item("21").Cap1 <> 0 Then

                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                            ElseIf .Item("21").Cap2 <> 0 Then

                                .Item("21").Total = .Item("21").Cap2

                            ElseIf .Item("21").Cap3 <> 0 Then

                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)

                            Else

                                .Item("21").Total = 0

                            End If

                        Else

                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                        End If


                        If mCONCEPTOSANUALES IsNot Nothing Then

                            Dim cls As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                            Dim mPrima As Double
                            If mPERIODO.IsAnioInicio = True Then
                                mPrima = mLimiteExento
                            Else
                                mPrima = mLimiteExento - cls.AcumuladoAnual
                            End If

                            If mPrima < 0 Then mPrima = 0

                            If mPrima > .Item("21").Total Then

                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else


                                .Item("EX21").Total = mPrima
                                .Item("PGR1").Total += .Item("21").Total - mPrima

                                .Item("21").Exento = mPrima
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If
                        Else

                            If ((mLimiteExento < .Item("21").Total) And .Item("21").Total > 0) Then

                                .Item("EX21").Total = mLimiteExento
                                .Item("PGR1").Total += .Item("21").Total - mLimiteExento

                                .Item("21").Exento = mLimiteExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else

                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If

                        End If

                        .Item("EXEN").Total += .Item("EX21").Total


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mMESES As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim fIngreso As Date
                        Dim fVaca As Integer = 0
                        Dim fPVaca As Integer = 0
                        Dim mLimiteExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        fIngreso = CDate(IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso))

                        fVaca = mTRABAJADOR.f_vaca

                        ''''''''''''''''incio de calculo para determinar prima vacacional
                        fPVaca = mTRABAJADOR.f_pvaca
                        If _
                        (fIngreso < mPERIODO.FechaInicial) And _
                        (mPERIODO.FechaInicial <= CDate(fIngreso.Day.ToString + "/" _
                        + fIngreso.Month.ToString + "/" & DateTime.Now.Year)) And
                        (mPERIODO.FechaFinal >= CDate(fIngreso.Day.ToString + "/" _
                        + fIngreso.Month.ToString + "/" & DateTime.Now.Year)) Then
                            mMESES = DateDiff(DateInterval.Day, fIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            mMESES = CDbl(Decimal.Truncate(mMESES))
                            mMESES += 1
                            .Item("21").Total = fVaca * mTRABAJADOR.SueldoDiario * (fPVaca / 100)
                            .Item("21").Cap1 = fVaca

                            If mCONCEPTOSANUALES IsNot Nothing Then

                                Dim cls As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                                Dim mPrima As Double
                                If mPERIODO.IsAnioInicio = True Then
                                    mPrima = mLimiteExento
                                Else
                                    mPrima = mLimiteExento - cls.AcumuladoAnual
                                End If

                                If mPrima < 0 Then mPrima = 0

                                If mPrima > .Item("21").Total Then

                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                Else


                                    .Item("EX21").Total = mPrima
                                    .Item("PGR1").Total += .Item("21").Total - mPrima

                                    .Item("21").Exento = mPrima
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                End If
                            Else

                                If ((mLimiteExento < .Item("21").Total) And .Item("21").Total > 0) Then

                                    .Item("EX21").Total = mLimiteExento
                                    .Item("PGR1").Total += .Item("21").Total - mLimiteExento

                                    .Item("21").Exento = mLimiteExento
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                Else

                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                End If
                            End If
                        End If

                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mLimiteExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("21").Capturado = True Then

                            If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then

                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)

                            ElseIf .Item("21").Cap3 <> 0 Then

                                .Item("21").Total = .Item("21").Cap3

                            End If

                        End If


                        If mCONCEPTOSANUALES IsNot Nothing Then

                            Dim cls As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                            Dim mPrima As Double
                            If mPERIODO.IsAnioInicio = True Then
                                mPrima = mLimiteExento
                            Else
                                mPrima = mLimiteExento - cls.AcumuladoAnual
                            End If

                            If mPrima < 0 Then mPrima = 0

                            If mPrima > .Item("21").Total Then

                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else


                                .Item("EX21").Total = mPrima
                                .Item("PGR1").Total += .Item("21").Total - mPrima

                                .Item("21").Exento = mPrima
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If
                        Else

                            If ((mLimiteExento < .Item("21").Total) And .Item("21").Total > 0) Then

                                .Item("EX21").Total = mLimiteExento
                                .Item("PGR1").Total += .Item("21").Total - mLimiteExento

                                .Item("21").Exento = mLimiteExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            Else

                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            End If

                        End If

                        .Item("EXEN").Total += .Item("EX21").Total


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then

                    .Item("22").Total = .Item("22").Cap1

                ElseIf .Item("22").Cap2 <> 0 Then

                    .Item("22").Total = .Item("22").Cap2

                ElseIf .Item("22").Cap3 <> 0 Then

                    .Item("22").Total = .Item("22").Cap3

                End If

                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then

                    .Item("23").Total = .Item("23").Cap1

                ElseIf .Item("23").Cap2 <> 0 Then

                    .Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total

                End If

                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("24").Cap1 <> 0 Then

                    .Item("24").Total = .Item("24").Cap1

                ElseIf .Item("24").Cap2 <> 0 Then

                    .Item("24").Total = .Item("24").Cap2

                ElseIf .Item("24").Cap3 <> 0 Then

                    .Item("24").Total = .Item("24").Cap3

                End If

                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("25").Cap1 <> 0 Then

                    .Item("25").Total = .Item("25").Cap1

                ElseIf .Item("25").Cap2 <> 0 Then

                    .Item("25").Total = .Item("25").Cap2

                ElseIf .Item("25").Cap3 <> 0 Then

                    .Item("25").Total = .Item("25").Cap3

                End If

                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mCONCEPTOS

                    .Item("27").Total = 0
                    If mPERIODO.IsMesFin = True Then
                        If .Item("27").Cap1 <> 0 Then

                            .Item("27").Total = .Item("27").Cap1

                        ElseIf .Item("27").Cap2 <> 0 Then

                            .Item("27").Total = .Item("27").Cap2

                        ElseIf .Item("27").Cap3 <> 0 Then

                            .Item("27").Total = .Item("27").Cap3

                        End If
                    End If

                    .Item("PGR1").Total += .Item("27").Total
                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("28").Cap1 <> 0 Then

                    .Item("28").Total = .Item("28").Cap1

                ElseIf .Item("28").Cap2 <> 0 Then

                    .Item("28").Total = .Item("28").Cap2

                ElseIf .Item("28").Cap3 <> 0 Then

                    .Item("28").Total = .Item("28").Cap3

                End If

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("29").Cap1 <> 0 Then

                    .Item("29").Total = .Item("29").Cap1

                ElseIf .Item("29").Cap2 <> 0 Then

                    .Item("29").Total = .Item("29").Cap2

                ElseIf .Item("29").Cap3 <> 0 Then

                    .Item("29").Total = .Item("29").Cap3

                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
