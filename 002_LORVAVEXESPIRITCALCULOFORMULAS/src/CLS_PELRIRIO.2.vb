' Computes overtime, double-shift, worked-holiday and worked-rest-day pay for one worker and
' period, and splits each amount into exempt (Exento) and taxable (Gravado) parts on entries of
' the concepts collection keyed by codes such as "10", "11", "17", "18" and "10C".
' p_10_HORAS_EXTRAS_ first folds the time records into week sums. For each week it then calls the
' private SUB_ helpers, which return Double arrays where index 0 is pay and index 1 is this call's
' exempt part, and it charges the exempt parts in turn against one limit shared by doubles,
' holidays, rest days and fixed hours. Exempt totals are mirrored in EX10, EX17 and EX18 and added
' to EXEN at the end. The daily base is UMA_Diario or SalarioMinimoDf from gPARAMS02, chosen by
' each concept's UMA flag, and errors are shown in a message box rather than rethrown.
Imports System.Windows.Forms

Partial Public Class CLS_PELRIRIO : Implements I_FORMULARIO

#Region "HORAS EXTRAS"

    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'HORAS EXTRAS
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            'inicializamos 
            mCON("10").Total = 0
            mCON("EX10").Total = 0
            mCON("11").Total = 0

            Dim mEXEN As Double = 0
            Dim mHORASEXTRA As CLS_TIEMPoEXTRA = Nothing
            Dim mTMP As Double = 0

            'sumarizamos
            Dim mCONCEPTOSHrsSUMARIADOS As New CLS_TIEMPoEXTRA_COLLECTION
            Dim mSemanaAnterior As Integer = 0
            Dim mCapturaAnterior As Integer = 0
            For Each mTE As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                ' Ends as the count of raw records, which is later passed as nExentos to every
                ' helper.
                mCapturaAnterior += 1
                If mTE.Semana <> mSemanaAnterior Then
                    mHORASEXTRA = New CLS_TIEMPoEXTRA
                    mHORASEXTRA.ClaveConcepto = mTE.Semana.ToString
                Else
                    mHORASEXTRA = mCONCEPTOSHrsSUMARIADOS(mTE.Semana.ToString)
                End If

                With mHORASEXTRA
                    .DescansoActuales += mTE.DescansoActuales
                    .DescansoAnteriores += mTE.DescansoAnteriores
                    .DescansoTotal += mTE.DescansoTotal
                    .FestivoActual += mTE.FestivoActual
                    .FestivoAnteriores += mTE.FestivoAnteriores
                    .FestivoTotal += mTE.FestivoTotal
                    .HorasExtraActuales += mTE.HorasExtraActuales
                    .HorasExtraAnteriores += mTE.HorasExtraAnteriores
                    .HorasExtraTotales += mTE.HorasExtraTotales
                    .HorasExtra_fijas += mTE.HorasExtra_fijas
                    .ClavePeriodo = mTE.ClavePeriodo
                    .Semana = mTE.Semana
                End With
                mCONCEPTOSHrsSUMARIADOS.Add(mHORASEXTRA)
                mSemanaAnterior = mTE.Semana
            Next


            mSemanaAnterior = 0
            ' Base of the exemption limit: UMA_Diario when concept 10 is flagged Exento_UMA, else
            ' the minimum wage.
            Dim mMontoHoraAdicional As Double = IIf(mCON("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mHoraSencilla As Integer = 0
            Dim mHorasFijas As Integer = 0
            Dim mHorasAdicionales As Double = 0
            Dim mNumeroDelaHoraAdicional As Integer = 0
            Dim mCapturaMensualHrsExtras As Double = 0
            Dim mCap1 As Integer = 0
            Dim mExentoAcumulado As Double = 0
            Dim mDOBLES As Double()
            Dim mTRIPLES As Double()
            Dim mFESTIVO As Double()
            Dim mDSMTOS As Double()
            Dim mHorasFijasEX As Double
            Dim mHorasFijasTM As Double()
            Dim mMontoMaximoHrsAdicionales As Double


            'procesomos
            For Each mTE As CLS_TIEMPoEXTRA In mCONCEPTOSHrsSUMARIADOS
                '1 Hora sencilla
                mHoraSencilla = Microsoft.VisualBasic.IIf(Mid(mPER.Categoria, 1, 1) = "Q", 10, 5)

                'Monto maximo de las horas adicionales
                mMontoMaximoHrsAdicionales = mMontoHoraAdicional * mHoraSencilla

                ' The limit is rebuilt for every summary as base × 10 for categories starting with
                ' "Q", else × 5; base 100 and a Q period give 1,000 to share among doubles,
                ' holidays, rest days and fixed hours. The running exempt amount resets only when
                ' the week changes.
                If mTE.Semana <> mSemanaAnterior Then mExentoAcumulado = 0

                mCapturaMensualHrsExtras = mCapturaAnterior
                mHorasFijas = IIf(Mid(mPER.Categoria, 1, 1) = "Q", 18, 9)
                mNumeroDelaHoraAdicional = 9

                ' The first 9 hours count as double and the rest as triple, added onto what the
                ' summary already holds: 12 hours give 9 doubles and 3 triples, 5 hours give 5
                ' doubles and none triple.
                mTE.HorasExtraDobles += Microsoft.VisualBasic.IIf(mTE.HorasExtraActuales >= mNumeroDelaHoraAdicional, mNumeroDelaHoraAdicional, mTE.HorasExtraActuales)
                mTE.HorasExtraTriples += Microsoft.VisualBasic.IIf(mTE.HorasExtraActuales >= mNumeroDelaHoraAdicional, mTE.HorasExtraActuales - mNumeroDelaHoraAdicional, 0)

                ' The flag is read from mHORASEXTRA, the last summary built in the first loop, so
                ' it has the same value for every week; when it is True nothing is computed and
                ' mSemanaAnterior is not advanced.
                If mHORASEXTRA.IsSemanaTrunca = False Then
                    'calculamos el valor de las horas extras dobles
                    mDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTE.HorasExtraDobles, 0, mCapturaMensualHrsExtras, mExentoAcumulado, mCON("10").Exento_UMA)
                    mCON("10").Cap1 += mTE.HorasExtraDobles
                    mCON("10").Total += mDOBLES(0)
                    mExentoAcumulado += mDOBLES(3)
                    mTMP = mDOBLES(1)
                    ' Exempt money beyond the remaining limit stays taxable: with a limit of
                    ' 1,000, an exempt part of 300 leaves 700 for the items that follow, while
                    ' 1,200 would be cut to 1,000 and the limit set to 0. Gravado is recomputed
                    ' from the running Total and Exento each time.
                    If mTMP >= mMontoMaximoHrsAdicionales Then
                        mCON("EX10").Total += mMontoMaximoHrsAdicionales
                        mCON("10").Exento += mMontoMaximoHrsAdicionales
                        mCON("10").Gravado = mCON("10").Total - mCON("10").Exento
                        mMontoMaximoHrsAdicionales = 0
                    Else
                        mCON("EX10").Total += mDOBLES(1)
                        mCON("10").Exento += mDOBLES(1)
                        mCON("10").Gravado = mCON("10").Total - mCON("10").Exento
                        mMontoMaximoHrsAdicionales -= mDOBLES(1)
                        mMontoMaximoHrsAdicionales = IIf(mMontoMaximoHrsAdicionales <= 0, 0, mMontoMaximoHrsAdicionales)
                    End If

                    'calculamos el valor de las horas extras triples
                    mTRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTE.HorasExtraTriples)
                    ' Triple hours are fully taxable; with SueldoDiario 400 and 3 triple hours the
                    ' helper gives 400 / 8 × 3 × 3 = 450.
                    mCON("11").Cap1 += mTE.HorasExtraTriples
                    mCON("11").Total += mTRIPLES(0)
                    mCON("11").Exento = 0
                    mCON("11").Gravado = mCON("11").Total - mCON("11").Exento

                    'FESTIVO
                    mFESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTE.FestivoActual, 0, mCapturaMensualHrsExtras, mExentoAcumulado, mCON("17").AplicaUma)
                    ' Holiday days use concept 17's AplicaUma text, and their exempt part is
                    ' charged to the limit the doubles already reduced.
                    mCON("17").Cap1 += mTE.FestivoActual
                    mCON("17").Total += mFESTIVO(0)
                    mExentoAcumulado += mFESTIVO(3)
                    mTMP = mFESTIVO(1)

                    If mTMP >= mMontoMaximoHrsAdicionales Then
                        ' When the limit is already used up but concept 17 has pay, a token 0.01
                        ' is booked as exempt.
                        If mMontoMaximoHrsAdicionales > 0 Then
                            mCON("EX17").Total += mMontoMaximoHrsAdicionales
                            mCON("17").Exento += mMontoMaximoHrsAdicionales
                            mCON("17").Gravado = mCON("17").Total - mCON("17").Exento
                            mMontoMaximoHrsAdicionales = 0
                        Else
                            If Not mCON("17").Total = 0 Then
                                'Si ya fuera exentas
                                mCON("EX17").Total += 0.01
                                mCON("17").Exento += 0.01
                                mCON("17").Gravado = mCON("17").Total - mCON("17").Exento
                                mMontoMaximoHrsAdicionales = 0
                            End If
                        End If
                    Else
                        If Not mTMP = 0 Then
                            mCON("EX17").Total += mTMP
                            mCON("17").Exento += mTMP
                            mCON("17").Gravado = mCON("17").Total - mCON("17").Exento
                            mMontoMaximoHrsAdicionales -= mTMP
                            mMontoMaximoHrsAdicionales = IIf(mMontoMaximoHrsAdicionales <= 0, 0, mMontoMaximoHrsAdicionales)
                        Else
                            If Not mCON("17").Total = 0 And mTMP > 0 Then
                                mCON("EX17").Total += 0.01
                                mCON("17").Exento += 0.01
                                mCON("17").Gravado = mCON("17").Total - mCON("17").Exento
                                mMontoMaximoHrsAdicionales = 0
                            End If
                        End If
                    End If

                    'DESCANSO
                    mDSMTOS = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTE.DescansoActuales, 0, mCapturaMensualHrsExtras, mExentoAcumulado, mCON("18").AplicaUma)

                    ' Rest days follow the same charging rule as doubles: the exempt part is cut
                    ' to what the limit still allows.
                    mCON("18").Cap1 += mTE.DescansoActuales
                    mCON("18").Total += mDSMTOS(0)
                    mExentoAcumulado += mDSMTOS(3)
                    mTMP = mDSMTOS(1)

                    If mTMP >= mMontoMaximoHrsAdicionales Then
                        mCON("EX18").Total += mMontoMaximoHrsAdicionales
                        mCON("18").Exento += mMontoMaximoHrsAdicionales
                        mCON("18").Gravado = mCON("18").Total - mCON("18").Exento
                        mMontoMaximoHrsAdicionales = 0
                    Else
                        mCON("EX18").Total += mDSMTOS(1)
                        mCON("18").Exento += mDSMTOS(1)
                        mCON("18").Gravado = mCON("18").Total - mCON("18").Exento
                        mMontoMaximoHrsAdicionales -= mDSMTOS(1)
                        mMontoMaximoHrsAdicionales = IIf(mMontoMaximoHrsAdicionales <= 0, 0, mMontoMaximoHrsAdicionales)
                    End If

                    'HORAS EXTRAS FIJAS
                    mHorasFijasTM = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTE.HorasExtra_fijas, 0, mCapturaMensualHrsExtras, mExentoAcumulado, mCON("10C").Exento_UMA)
                    ' Fixed hours are charged to EX10 rather than a separate exempt entry, and
                    ' index 1 of their result feeds the running exempt amount.
                    mCON("10C").Cap1 += mTE.HorasExtra_fijas
                    mCON("10C").Total += mHorasFijasTM(0)
                    mExentoAcumulado += mHorasFijasTM(1)
                    mTMP = mHorasFijasTM(1)

                    ' Fixed hours receive exemption only while some of the limit remains.
                    If (mTMP >= mMontoMaximoHrsAdicionales And mMontoMaximoHrsAdicionales > 0) Then
                        mCON("EX10").Total += mMontoMaximoHrsAdicionales
                        mCON("10C").Exento += mMontoMaximoHrsAdicionales
                        mCON("10C").Gravado = mCON("10C").Total - mCON("10C").Exento
                        mMontoMaximoHrsAdicionales = 0
                    Else
                        If (mTMP > 0 And mMontoMaximoHrsAdicionales > 0 And mTMP < mMontoMaximoHrsAdicionales) Then
                            mCON("EX10").Total += mHorasFijasTM(1)
                            mCON("10C").Exento += mHorasFijasTM(1)
                            mCON("10C").Gravado = mCON("10C").Total - mCON("10C").Exento
                            mMontoMaximoHrsAdicionales -= mDSMTOS(1)
                            mMontoMaximoHrsAdicionales = IIf(mMontoMaximoHrsAdicionales <= 0, 0, mMontoMaximoHrsAdicionales)
                        Else
                            ' Otherwise, if 10C has pay, nothing is added to its exemption and the
                            ' remaining limit is zeroed.
                            If (Not mCON("10C").Total = 0 And mTMP >= 0) Then
                                mCON("EX10").Total += 0
                                mCON("10C").Exento += 0
                                mCON("10C").Gravado = mCON("10C").Total - mCON("10C").Exento
                                mMontoMaximoHrsAdicionales = 0
                            End If
                        End If
                    End If

                    ' Advancing the week here is what lets the check at the top of the loop reset
                    ' the running exempt amount for a new week.
                    mSemanaAnterior = mTE.Semana
                End If


            Next
            ' Because EX17 and EX18 are not zeroed at the start, anything they held before this
            ' call is also counted in EXEN.
            mCON("EXEN").Total += mCON("EX10").Total
            mCON("EXEN").Total += mCON("EX17").Total
            mCON("EXEN").Total += mCON("EX18").Total

        Catch ex As Exception
            ' A failing helper returns Nothing, and indexing that array also lands here; totals
            ' changed before the failure are kept.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

#Region "HORAS EXTRAS DOBLES"
    ''' <summary>
    ''' Pays Horas at twice the hourly rate (SueldoDiario / 8) and splits it: at or below the
    ''' minimum wage all of it is exempt, otherwise half is exempt up to base × 10 or × 5 by
    ''' category, then limited by AcumEx. When Horas is not positive, all five elements are zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mMONTO(4) As Double
            Dim mMONTOEXCENTOS As Double
            If Horas > 0 Then
                Dim SalarioMinimoDfT As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim HoraSencilla As Double = IIf(Mid(mPER.Categoria, 1, 1) = "Q", 10, 5)
                mMONTOEXCENTOS = SalarioMinimoDfT * HoraSencilla

                'El Monto= Salario diario / 8 horas * 2*Horas
                mMONTO(0) = mTRAB.SueldoDiario / 8 * 2 * Horas

                ' This test always uses SalarioMinimoDf, even when ExentoUMA selects UMA for the
                ' limit.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mMONTO(1) = mMONTO(0)
                    mMONTO(3) = mMONTO(0)
                Else
                    ' With pay 400 and a limit of 500, half (200) goes to indexes 1, 2 and 3; with
                    ' pay 1,400, index 1 is held at 500 and index 2 gets 900.
                    If mMONTO(0) / 2 <= mMONTOEXCENTOS Then
                        mMONTO(1) = mMONTO(0) / 2
                        mMONTO(2) = mMONTO(0) / 2
                        mMONTO(3) = mMONTO(0) / 2
                    Else
                        mMONTO(1) = mMONTOEXCENTOS
                        mMONTO(2) = mMONTO(0) - mMONTOEXCENTOS
                        mMONTO(3) = mMONTOEXCENTOS
                    End If
                End If

                ' With AcumEx 400, an exempt part of 200 and a limit of 500, index 1 becomes 100
                ' and index 3 becomes 500; otherwise index 3 carries AcumEx plus this exempt part.
                If AcumEx + mMONTO(3) > mMONTOEXCENTOS Then
                    mMONTO(1) = mMONTOEXCENTOS - AcumEx
                    If mMONTO(1) < 0 Then mMONTO(1) = 0
                    mMONTO(3) = mMONTOEXCENTOS
                Else
                    mMONTO(3) = AcumEx + mMONTO(3)
                End If
            End If
            Return mMONTO
        Catch ex As Exception
            ' After the message the function falls through and returns Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Triples"

    ''' <summary>
    ''' Puts SueldoDiario / 8 × 3 × Horas in indexes 0 and 2 with nothing exempt; the result is all
    ''' zeros when Horas is not positive.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMONTO(3) As Double
            If Horas > 0 Then
                mMONTO(0) = mTRAB.SueldoDiario / 8 * 3 * Horas
                mMONTO(2) = mMONTO(0)
                mMONTO(2) = mMONTO(0)

            End If
            Return mMONTO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FESTIVO"

    ''' <summary>
    ''' Pays Dias at double the daily wage; unlike the hours helpers, the minimum-wage test uses the
    ''' same base as the limit (UMA when AplicaUMA trims to "SI"). AplicaUMA must not be Nothing,
    ''' since Trim is called on it.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal AplicaUMA As String) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim SalarioMinimoDfT As Double
            Dim mMONTO(4) As Double
            Dim mMONTOEXCENTOS As Double
            If Dias > 0 Then
                SalarioMinimoDfT = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Days are rounded up, replacing the passed nExentos: 1.5 gives 2, so base 100
                ' gives a limit of 100 × 5 × 2 = 1,000; 2.0 stays 2.
                nExentos = IIf(((Dias - Decimal.Truncate(CDec(Dias))) > 0), (Decimal.Truncate(CDec(Dias)) + 1), Decimal.Truncate(CDec(Dias)))
                mMONTOEXCENTOS = SalarioMinimoDfT * 5 * nExentos

                ' SueldoDiario 300 and 1.5 days give 900.
                mMONTO(0) = mTRAB.SueldoDiario * 2 * Dias

                If mTRAB.SueldoDiario <= SalarioMinimoDfT Then
                    mMONTO(1) = mMONTO(0)
                    mMONTO(3) = mMONTO(0)
                Else
                    If mMONTO(0) / 2 <= mMONTOEXCENTOS Then
                        mMONTO(1) = mMONTO(0) / 2
                        mMONTO(2) = mMONTO(0) / 2
                        mMONTO(3) = mMONTO(0) / 2
                    Else
                        mMONTO(1) = mMONTOEXCENTOS
                        mMONTO(2) = mMONTO(0) - mMONTOEXCENTOS
                        mMONTO(3) = mMONTOEXCENTOS
                    End If
                End If

                ' Same AcumEx limiting as the double-hours helper.
                If AcumEx + mMONTO(3) > mMONTOEXCENTOS Then
                    mMONTO(1) = mMONTOEXCENTOS - AcumEx
                    If mMONTO(1) < 0 Then mMONTO(1) = 0
                    mMONTO(3) = mMONTOEXCENTOS
                Else
                    mMONTO(3) = AcumEx + mMONTO(3)
                End If
            End If
            Return mMONTO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "DESCANSO"

    ''' <summary>
    ''' Works like the holiday helper, but the limit multiplies by nExentos exactly as passed, which
    ''' from p_10_HORAS_EXTRAS_ is the raw record count: base 100 and 3 records give 1,500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal AplicaUMA As String) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mSalarioMinimo As Double
            Dim mMONTO(4) As Double
            Dim mMONTOEXCENTOS As Double
            If Dias > 0 Then
                ' AplicaUMA must not be Nothing, since Trim is called on it.
                mSalarioMinimo = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mMONTOEXCENTOS = mSalarioMinimo * 5 * nExentos

                mMONTO(0) = mTRAB.SueldoDiario * 2 * Dias

                If mTRAB.SueldoDiario <= mSalarioMinimo Then
                    mMONTO(1) = mMONTO(0)
                    mMONTO(3) = mMONTO(0)
                Else
                    If mMONTO(0) / 2 <= mMONTOEXCENTOS Then
                        mMONTO(1) = mMONTO(0) / 2
                        mMONTO(2) = mMONTO(0) / 2
                        mMONTO(3) = mMONTO(0) / 2
                    Else
                        mMONTO(1) = mMONTOEXCENTOS
                        mMONTO(2) = mMONTO(0) - mMONTOEXCENTOS
                        mMONTO(3) = mMONTOEXCENTOS
                    End If
                End If

                If AcumEx + mMONTO(3) > mMONTOEXCENTOS Then
                    mMONTO(1) = mMONTOEXCENTOS - AcumEx
                    If mMONTO(1) < 0 Then mMONTO(1) = 0
                    mMONTO(3) = mMONTOEXCENTOS
                Else
                    mMONTO(3) = AcumEx + mMONTO(3)
                End If
            End If
            Return mMONTO
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "HORAS EXTRAS FIJAS"
    ''' <summary>
    ''' Pays SueldoDiario / 7 × 2 × Horas with a limit of base × 5 regardless of hours or category,
    ''' and applies no AcumEx limiting, so index 3 is only this call's exempt part. SueldoDiario 350
    ''' and 2 hours give 200, half of which (100) is exempt above the minimum wage.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mMONTO(4) As Double
            Dim mMONTOEXCENTOS As Double
            If Horas > 0 Then
                Dim SalarioMinimoDfT As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mMONTOEXCENTOS = SalarioMinimoDfT * 5

                mMONTO(0) = mTRAB.SueldoDiario / 7 * 2 * Horas

                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mMONTO(1) = mMONTO(0)
                    mMONTO(3) = mMONTO(0)
                Else
                    If mMONTO(0) / 2 <= mMONTOEXCENTOS Then
                        mMONTO(1) = mMONTO(0) / 2
                        mMONTO(2) = mMONTO(0) / 2
                        mMONTO(3) = mMONTO(0) / 2
                    Else
                        mMONTO(1) = mMONTOEXCENTOS
                        mMONTO(2) = mMONTO(0) - mMONTOEXCENTOS
                        mMONTO(3) = mMONTOEXCENTOS
                    End If
                End If
            End If
            Return mMONTO
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "TURNOS DOBLES"
    ''' <summary>
    ''' When captured, Cap1 days are paid at double the daily wage, Cap2 is taken as a fixed amount
    ''' only if Cap1 is 0, and 0 is used if both are 0; when not captured the Cap1 formula applies
    ''' regardless of Cap2. Cap1 3 and SueldoDiario 300 give 1,800, all of it taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If Not .Item("15").Cap1 = 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        If Not .Item("15").Cap2 = 0 Then
                            .Item("15").Total = .Item("15").Cap2
                        Else
                            .Item("15").Total = 0
                        End If
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                End If
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FESTIVO TRABAJADO"
    ''' <summary>
    ''' Total adds both the Cap1 days at double wage and Cap2. Total, Exento and EX17 are assigned
    ''' outright, so running this after p_10_HORAS_EXTRAS_ replaces what that method accumulated for
    ''' concept 17, while PGR1 grows on every call.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim mSalarioMinimoDf As Double = IIf(mCON("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCON("17").Total = mCON("17").Cap1 * mTRAB.SueldoDiario * 2 + mCON("17").Cap2
            mCON("PGR1").Total += mCON("17").Total
            mCON("17").Exento = 0
            ' Half the pay is exempt up to 5 base days below 2 days, else up to 10: with Cap1 1,
            ' SueldoDiario 400 and base 100 the total is 800 and 400 is exempt; with Cap1 3 the
            ' total is 2,400, half is 1,200 and the exempt part is held at 1,000.
            If mCON("17").Cap1 < 2 Then
                If mCON("17").Total / 2 > mSalarioMinimoDf * 5 Then
                    mCON("17").Exento = mSalarioMinimoDf * 5
                Else
                    mCON("17").Exento = mCON("17").Total / 2
                End If
            Else
                If mCON("17").Total / 2 > mSalarioMinimoDf * 10 Then
                    mCON("17").Exento = mSalarioMinimoDf * 10
                Else
                    mCON("17").Exento = mCON("17").Total / 2
                End If
            End If

            mCON("EX17").Total = mCON("17").Exento


            mCON("17").Gravado = mCON("17").Total - mCON("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DESCANSO TRABAJADO"
    ''' <summary>
    ''' Total is recomputed only when Capturado; otherwise the existing Total, for example one built
    ''' by p_10_HORAS_EXTRAS_, is kept and only re-split, with Exento and EX18 assigned outright.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim mSalarioMinimoDf As Double = IIf(mCON("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCON("18").Capturado Then
                If Not mCON("18").Cap1 = 0 Then
                    mCON("18").Total = mCON("18").Cap1 * mTRAB.SueldoDiario * 2
                Else
                    If Not mCON("18").Cap2 = 0 Then
                        mCON("18").Total = mCON("18").Cap2
                    Else
                        mCON("18").Total = 0
                    End If
                End If
            End If
            mCON("18").Exento = 0
            ' Uses the same split as holidays; a Cap1 of 0 with a Cap2 amount falls under the
            ' 5-day limit.
            If mCON("18").Cap1 < 2 Then
                If mCON("18").Total / 2 > mSalarioMinimoDf * 5 Then
                    mCON("18").Exento = mSalarioMinimoDf * 5
                Else
                    mCON("18").Exento = mCON("18").Total / 2
                End If
            Else
                If mCON("18").Total / 2 > mSalarioMinimoDf * 10 Then
                    mCON("18").Exento = mSalarioMinimoDf * 10
                Else
                    mCON("18").Exento = mCON("18").Total / 2
                End If
            End If
            mCON("EX18").Total = mCON("18").Exento
            mCON("18").Gravado = mCON("18").Total - mCON("18").Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
