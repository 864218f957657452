' Computes payroll concept amounts for one worker, reading and writing the entries of a shared
' CLS_COLLECTION_CONCEPTOS keyed by concept code. The methods for "45", "45A", "46", "50" and
' "56B" each fill their concept's Total, split it into Exento and Gravado, and add the taxable
' part to the running "PGR1" Total. They must therefore run before the d_51 methods, which take
' "PGR1" as the base for a table lookup and write "IMP1", "CRED", "51" and "51A". Captured values
' (Capturado, with Cap1, Cap2 and Cap3 tried in that order) override computed ones throughout.
' Every method catches its own exceptions and shows them in a message box instead of rethrowing,
' so the caller continues with whatever totals were already written.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms


Partial Public Class CLS_ZENRANOR : Implements I_FORMULARIO

    ''' <summary>
    ''' Folds concepts "44", "44A" and "28" into "44Z". Unless "44Z" is captured, its Total is the
    ''' sum of the three, and the sources are then zeroed so the amount is not counted twice. All of
    ''' "44Z" is treated as exempt and mirrored into "EX44"; none of it is added to "PGR1". Example:
    ''' 100 + 50 + 25 gives a "44Z" Total of 175, with Exento 175 and Gravado 0.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, the first non-zero of Cap1, Cap2 and Cap3 wins; if all three are
                ' zero, Total keeps whatever it held before this call.
                If .Item("44Z").Capturado = True Then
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

                ' Zeroing runs after the sum on both paths, so the source amounts are cleared even
                ' when a captured value replaces their sum.
                .Item("44").Total = 0
                .Item("44").Exento = 0

                .Item("44A").Total = 0
                .Item("44A").Exento = 0

                .Item("28").Total = 0
                .Item("28").Exento = 0

                .Item("44Z").Exento = .Item("44Z").Total
                .Item("44Z").Gravado = 0
                .Item("EX44").Total = .Item("44Z").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "45" for workers whose TipoTrabajador is not "PL", capping the exempt part at
    ''' 28 times the value from GetSalarioMinimo_, rounded to a whole number. A captured Cap1 is
    ''' taken as is. Otherwise an amount is computed only when the previous-month figure from
    ''' GetTrabajadorVigenteMesAnterior is non-zero, and then only in the first sequence of a
    ''' "CATORCENAL" period that is not a Finiquitos payroll. The exempt part goes to "EX49" and is
    ''' added to "EXEN"; the remainder is added to "PGR1".
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDIASTRABAJADOS As Integer
            Dim mDATATABLE As DataTable
            Dim mDATAVIEW As DataView
            Dim mDIASMENSUAL As Integer
            Dim mFECHAFINMES As DateTime
            Dim mFECHAINICIOMES As DateTime
            Dim mINICIOVIGENCIA As Integer
            Dim mSUELDOQUINCENAL As Double
            Dim mDIASACUMULADOS As Integer
            Dim mVALESDESPENSA As Double
            Dim mSALARIOMINIMO As Double
            Dim mSALARIOMINIMOS As Double
            Dim mExencion As Double
            Dim mMENSUAL As Double
            Dim mFactor As Double
            Dim mFactor1 As Double
            Dim mMeses As Double
            Dim mDiasContrato As Integer
            With mCONCEPTOS

                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mROWS() As DataRow




                ' A non-zero value is required for the computed path; it is later converted to an
                ' Integer and used as the day multiplier for SueldoDiario.
                Dim mVigenciaAnterior As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR_.Clave.Trim, mPERIODO_.Ejercicio, mPERIODO_.MesAcumula)


                ' The reset comes first, so "PL" workers, and workers who match neither branch,
                ' end with a "45" Total of 0 and add nothing to "EXEN" or "PGR1".
                .Item("45").Total = 0
                If mTRABAJADOR_.TipoTrabajador.Trim <> "PL" Then

                    If .Item("45").Capturado = True Then

                        mMENSUAL = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                        ' Example: if GetSalarioMinimo_ returns 100.5, the cap is 2814 after
                        ' rounding.
                        mSALARIOMINIMOS = mMENSUAL * 28
                        mSALARIOMINIMOS = Math.Round(mSALARIOMINIMOS, 0)

                        .Item("45").Total = .Item("45").Cap1
                        ' The exempt part is the smaller of Total and the cap. Example: a captured
                        ' 3000 against a cap of 2814 gives Exento 2814, and 186 goes to Gravado
                        ' and is added to "PGR1".
                        mExencion = IIf(.Item("45").Total <= mSALARIOMINIMOS, .Item("45").Total, mSALARIOMINIMOS)
                        .Item("EX49").Total = mExencion
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                        .Item("45").Exento = mExencion
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                    ElseIf mVigenciaAnterior <> 0 Then

                        ' CType to Integer rounds the Double to the nearest whole number rather
                        ' than truncating it.
                        mDIASTRABAJADOS = CType(mVigenciaAnterior, Integer)
                        mMENSUAL = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                        mSALARIOMINIMOS = mMENSUAL * 28
                        mSALARIOMINIMOS = Math.Round(mSALARIOMINIMOS, 0)


                        mVALESDESPENSA = 0
                        .Item("45").Total = 0
                        ' Outside these conditions the amount stays 0, so the "45" Total, "EX49"
                        ' and the amounts added to "EXEN" and "PGR1" are all 0 for this period.
                        If mPERIODO_.Categoria = "CATORCENAL" And mPERIODO_.SecuenciaActual = 1 And mPERIODO_.TipoNomina <> TipoNomina.Finiquitos Then

                            If .Item("45").Capturado = True Then
                                mVALESDESPENSA = .Item("45").Cap1

                            Else
                                mFactor = 0
                                ' Only the first character of CategoriaFactor picks the factor:
                                ' "S" selects ValesDespensaSp, and anything else selects
                                ' ValesDespensaCp.
                                If Mid(mTRABAJADOR_.CategoriaFactor.Trim, 1, 1) = "S" Then
                                    mFactor = gPARAMS02.ValesDespensaSp
                                Else
                                    mFactor = gPARAMS02.ValesDespensaCp
                                End If

                                ' Daily salary times the day count, plus the "14" Total, scaled by
                                ' the factor, so "14" must already be computed for this period.
                                ' Example: SueldoDiario 200, 14 days, a "14" Total of 300 and a
                                ' factor of 0.1 give (2800 + 300) × 0.1 = 310.
                                mVALESDESPENSA = (((mTRABAJADOR_.SueldoDiario * mDIASTRABAJADOS) + .Item("14").Total) * mFactor)
                            End If

                        End If


                        ' On this path the amount itself is capped before rounding, so Exento
                        ' always equals Total and Gravado is 0, unlike the captured path.
                        If mVALESDESPENSA > mSALARIOMINIMOS Then
                            mVALESDESPENSA = mSALARIOMINIMOS
                        End If

                        ' Rounds to a whole number, going up only when the fraction is strictly
                        ' above 0.5: 310.5 becomes 310 and 310.51 becomes 311. Decimal.Truncate
                        ' drops the fraction toward zero.
                        If mVALESDESPENSA - CDbl(Decimal.Truncate(CDec(mVALESDESPENSA))) > 0.5 Then
                            mVALESDESPENSA = CDbl(Decimal.Truncate(CDec(mVALESDESPENSA)) + 1)
                        Else
                            mVALESDESPENSA = CDbl(Decimal.Truncate(CDec(mVALESDESPENSA)))
                        End If
                        .Item("45").Total = mVALESDESPENSA

                        mExencion = IIf(.Item("45").Total <= mSALARIOMINIMOS, .Item("45").Total, mSALARIOMINIMOS)
                        .Item("EX49").Total = mExencion
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                        .Item("45").Exento = mExencion
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "45A" to its captured Cap1, or to 0 when it is not captured; Cap2 and Cap3 are
    ''' not read. All of it is taxable: Exento is 0 and the full Total is added to "PGR1".
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                .Item("45A").Total = 0
                If .Item("45A").Capturado = True Then
                    .Item("45A").Total = .Item("45A").Cap1

                End If

                .Item("PGR1").Total += .Item("45A").Total

                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "46" from the first non-zero capture: Cap1 times 40% of SueldoDiario, Cap2
    ''' times the full SueldoDiario, or Cap3 as a fixed amount. Example: SueldoDiario 300 and Cap1 3
    ''' give 360. With all three zero, Total keeps its previous value, and that value is still added
    ''' to "PGR1" in full because Exento is 0.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Inside this inner With the leading dot refers to mTRABAJADOR, so the concept
                ' collection has to be named explicitly.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                    ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                    ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                        mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                    End If
                End With
                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept "50" takes the first non-zero of Cap1, Cap2 and Cap3 and is fully taxable. With no
    ''' capture, its existing Total is still added to "PGR1".
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern as "50", for concept "56B": the first non-zero capture becomes Total,
    ''' and all of it is taxable and added to "PGR1". The extra collection parameters are not read.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds "51B" from concepts "31" and "31A" when their Reglamento is 86. Each amount is spread
    ''' over a month as amount / 365 × 30.4. The tax routine is run on SueldoDiario × 30 with and
    ''' without that slice, and the difference divided by the slice gives a rate that is applied to
    ''' the whole amount. The results for the two concepts are summed into "51B".
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Regla31 As New CLS_IMPUESTOS
        Dim Regla31_30A As New CLS_IMPUESTOS
        Dim Regla32A As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                Dim m As Integer
                m = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mSUELDO As Double = mTRABAJADOR.SueldoDiario * 30
                Dim mBASE As Double
                Dim mISPTEXENTO As Double = 0
                Dim mBASE2, mSUELDO2, mISPT, mISPT2 As Double

                ' Regla31 holds the result for the plain monthly salary and is the baseline
                ' subtracted in both blocks. Regla31_30A is recomputed in each block, so its ISPT
                ' reflects only the most recent call.
                Regla31.CalculoReglamento113_(mSUELDO)

                If .Item("31").Reglamento = 86 Then
                    ' For "31" the "EX31" Total is subtracted first, so only the non-exempt part
                    ' is spread; "31A" below uses its full Total. Example: a base of 3650 gives a
                    ' slice of 304; if the tax rises by 30.4, the rate is 0.1 and 365 is added.
                    mBASE = .Item("31").Total - .Item("EX31").Total
                    mBASE2 = (mBASE / 365) * 30.4
                    mSUELDO2 = mSUELDO + mBASE2
                    Regla31_30A.CalculoReglamento113_(mSUELDO2)
                    mISPT = Regla31_30A.ISPT - Regla31.ISPT
                    ' This check keeps a zero slice from being used as a divisor; a zero base then
                    ' adds nothing.
                    If mBASE2 <> 0 Then
                        mISPT2 = mISPT / mBASE2
                        mISPTEXENTO += mBASE * mISPT2
                    Else
                        mISPTEXENTO += 0
                    End If
                Else
                    mISPTEXENTO += 0
                End If

                If .Item("31A").Reglamento = 86 Then
                    mBASE = .Item("31A").Total
                    mBASE2 = (mBASE / 365) * 30.4
                    mSUELDO2 = mSUELDO + mBASE2
                    Regla31_30A.CalculoReglamento113_(mSUELDO2)
                    mISPT = Regla31_30A.ISPT - Regla31.ISPT
                    If mBASE2 <> 0 Then
                        mISPT2 = mISPT / mBASE2
                        mISPTEXENTO += mBASE * mISPT2
                    Else
                        mISPTEXENTO += 0
                    End If
                Else
                    mISPTEXENTO += 0
                End If

                .Item("51B").Total = mISPTEXENTO
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the tax for the period directly from "PGR1", using CLS_IMPUESTOS with the table
    ''' named by the period's Tabla_Ispt. The CalculoImpuestoSegunTabla result goes to "IMP1" and
    ''' the CalculoSubsidioSegunTabla result goes to "CRED". Their difference is then split into
    ''' "51" or "51A".
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mBASE As Double = .Item("PGR1").Total
                Dim mISPT As Double = 0
                Dim mSUBS As Double = 0
                Dim mRESULT As Double

                ' A zero or negative base skips the lookup and leaves both results at 0, so "IMP1"
                ' and "CRED" are reset rather than kept.
                If mBASE > 0 Then
                    mISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
                    mSUBS = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
                End If


                .Item("IMP1").Total = mISPT
                .Item("CRED").Total = mSUBS

                ' A positive difference goes to "51" and a negative one goes to "51A" as a
                ' negative number, each zeroing the other. A difference of exactly 0 writes
                ' neither, so both keep their earlier Totals.
                mRESULT = .Item("IMP1").Total - .Item("CRED").Total
                If mRESULT > 0 Then
                    .Item("51").Total = mRESULT
                    .Item("51A").Total = 0
                ElseIf mRESULT < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mRESULT
                End If

                ' A captured "51" uses its first non-zero Cap and zeroes "51A". The "51A" check
                ' runs afterward and zeroes "51", so when both are captured "51A" wins.
                If .Item("51").Capturado = True Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "IMP1", "CRED", "51" and "51A" from "PGR1" in one of two modes chosen by IsMesFin.
    ''' At month end the base is the month's accumulated "PGR1" plus this period, and the amounts
    ''' already accumulated for "IMP1" and "CRED" are subtracted. Otherwise PGR1_anterior plus this
    ''' period's "PGR1" is projected to DiasProyecta days, taxed, and scaled back to this period's
    ''' days. The tax uses the GetTablaImpuestos113 row and "CRED" uses the GetTablaImpuestos115
    ''' row.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mBASE As Double
                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double
                Dim mTABLAISR As DataTable
                Dim mISPT As Double
                Dim mCRED As Double
                Dim mSUBS As Double
                Dim mRESULT As Double
                Dim mIspt1, mIspt2, mIspt3 As CLS_TABLAS_IMPUESTOS
                Dim mPORCIENTO As Double
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mDIASPROYECTA As Double
                Dim mDIASXIMPORTE As Double
                Dim mDIAS As Double
                Dim mIMPORTE As Double


                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

                mDIASPROYECTA = gPARAMS02.DiasProyecta
                ' The day count for this period comes from the "DVIG", "DPEND", "DVAC", "DIASC"
                ' and "SEPD" Totals; when it is 0, the computed base is 0 in both modes.
                mDIASXIMPORTE = .Item("DVIG").Total + _
                                .Item("DPEND").Total + _
                                .Item("DVAC").Total + _
                                .Item("DIASC").Total + _
                                .Item("SEPD").Total

                ' Days already accumulated in the month, from "DVIG", "DPEND" and "DVAC" only.
                ' mIMPORTE adds them to this period's days and is used only to rescale a negative
                ' "51A" at month end.
                mDIAS = mANUALES_.Item("DVIG").AcumuladoMensual + _
                        mANUALES_.Item("DPEND").AcumuladoMensual + _
                        mANUALES_.Item("DVAC").AcumuladoMensual

                mIMPORTE = mDIASXIMPORTE + mDIAS

                If .Item("PGR1").Total > 0 Then

                    If mPERIODO_.IsMesFin = True Then
                        mBASE = IIf(mDIASXIMPORTE > 0, mANUALES_.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                    Else
                        ' Example: a PGR1_anterior of 0, a current "PGR1" of 3000, 15 days and a
                        ' DiasProyecta of 30.4 give a projected base of 3000 / 15 × 30.4 = 6080.
                        mBASE = IIf(mDIASXIMPORTE > 0, ((mTRABAJADOR_.PGR1_anterior + .Item("PGR1").Total) / mDIASXIMPORTE) * mDIASPROYECTA, 0)
                    End If

                    ' A non-zero capture replaces both the "PGR1" Total and the base in either
                    ' mode, so the captured value is not projected. The tax computed from it is
                    ' still scaled or reduced below.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mBASE = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mBASE = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mBASE = .Item("PGR1").Total
                    End If

                    mIspt1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE)
                    mIspt2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE)
                    mIspt3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE)

                    mLimiteInferior = mIspt1.LimiteInferior
                    mCuotaFija = mIspt1.CuotaFija
                    mPORCIENTO = mIspt1.Excedente / 100
                    ' The tax is the excess over LimiteInferior times the Excedente percentage,
                    ' plus CuotaFija. Example: a base of 6080, a limit of 5000, 20% and a fixed
                    ' 300 give 1080 × 0.2 + 300 = 516.
                    mISPT = ((mBASE - mLimiteInferior) * mPORCIENTO) + mCuotaFija

                    If mPERIODO_.IsMesFin = True Then
                        mISPT = mISPT - mANUALES_.Item("IMP1").AcumuladoMensual
                    Else
                        ' Scales the projected tax back to this period's days. Example: 516 / 30.4
                        ' × 15 ≈ 254.61.
                        mISPT = (mISPT / mDIASPROYECTA) * mDIASXIMPORTE
                    End If


                    .Item("IMP1").Total = mISPT


                    ' A captured "IMP1" with a non-zero Cap replaces the computed tax. "CRED"
                    ' below is overridden by any non-zero Cap without checking Capturado.
                    If .Item("IMP1").Capturado = True Then

                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If

                    End If

                    ' "SUBS" is set to 0 on both branches, so the net below is in effect "IMP1"
                    ' minus "CRED".
                    .Item("SUBS").Total = 0

                    ' "CRED" takes only the CuotaFija of the GetTablaImpuestos115 row, then is
                    ' reduced or scaled by the same month-end rule as the tax.
                    mCRED = mIspt3.CuotaFija

                    If mPERIODO_.IsMesFin = True Then
                        mCRED = mCRED - mANUALES_.Item("CRED").AcumuladoMensual
                    Else
                        mCRED = (mCRED / mDIASPROYECTA) * mDIASXIMPORTE
                    End If

                    .Item("CRED").Total = mCRED


                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                mRESULT = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If mRESULT > 0 Then
                    .Item("51").Total = mRESULT
                    .Item("51A").Total = 0
                ElseIf mRESULT < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mRESULT
                End If

                ' At month end a negative "51A" is rescaled by total days over DiasProyecta.
                ' Example: -100 with a DiasProyecta of 30.4 stays -100 when mIMPORTE is 30.4 and
                ' becomes -50 when it is 15.2.
                If mPERIODO_.IsMesFin = True And .Item("51A").Total < 0 Then
                    .Item("51A").Total = (.Item("51A").Total / mDIASPROYECTA) * mIMPORTE
                End If

                ' Captures are applied last, so they override the rescaled result. A captured
                ' "51A" is checked after "51" and zeroes it.
                If .Item("51").Capturado = True Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's tax by multiplying this period's "PGR1" by the sequences left in the
    ''' month and adding what the month has already accumulated. It then looks up the table rows,
    ''' subtracts the "IMP1" and "CRED" already accumulated, and divides what remains over the
    ''' remaining sequences, spreading the month's amount evenly across the periods still to be
    ''' paid.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mBASE As Double
                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double
                Dim mTABLAISR As DataTable
                Dim mISPT As Double
                Dim mCRED As Double
                Dim mRESULT As Double
                Dim mIspt1, mIspt2, mIspt3 As CLS_TABLAS_IMPUESTOS
                Dim mPORCIENTO As Double
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim mSECUENCIASRESTANTES As Integer
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mMONTOS As Double

                ' The current sequence counts as remaining, with a floor of 1 so the divisions
                ' below never divide by zero. Example: SecuenciasMes 2 and SecuenciaActual 1 give
                ' 2; at sequence 2 the count is 1.
                mSECUENCIASRESTANTES = mPERIODO_.SecuenciasMes - mPERIODO_.SecuenciaActual + 1
                If mSECUENCIASRESTANTES <= 0 Then
                    mSECUENCIASRESTANTES = 1
                End If


                ' A captured "PGR1" uses only Cap1, and that value is taken as the full monthly
                ' base, with no projection and no accumulated amount added.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBASE = .Item("PGR1").Total
                Else
                    ' Example: 3000 in each of two sequences gives 3000 × 2 + 0 = 6000 in the
                    ' first and 3000 × 1 + 3000 = 6000 in the second, so the base stays level
                    ' through the month.
                    mBASE = (.Item("PGR1").Total * mSECUENCIASRESTANTES) + mANUALES_.Item("PGR1").AcumuladoMensual
                End If

                ' This test checks this period's Total, not the projected base, so a zero or
                ' negative "PGR1" zeroes "IMP1", "CRED" and "SUBS" even when earlier periods
                ' accumulated amounts.
                If .Item("PGR1").Total > 0 Then

                    mIspt1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE)
                    mIspt2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE)
                    mIspt3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE)

                    ' Captured "IMP1" and "CRED" take Cap1 as is, without subtracting the
                    ' accumulated amounts, but they are still divided by the remaining sequences
                    ' below.
                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLimiteInferior = mIspt1.LimiteInferior
                        mCuotaFija = mIspt1.CuotaFija
                        mPORCIENTO = mIspt1.Excedente / 100
                        mISPT = ((mBASE - mLimiteInferior) * mPORCIENTO) + mCuotaFija
                        .Item("IMP1").Total = mISPT - mANUALES_.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mCRED = mIspt3.CuotaFija
                        .Item("CRED").Total = mCRED - mANUALES_.Item("CRED").AcumuladoMensual
                    End If

                    ' Example: a monthly tax of 516, with nothing accumulated and 2 sequences
                    ' left, gives 258 for this period.
                    .Item("IMP1").Total = .Item("IMP1").Total / mSECUENCIASRESTANTES
                    .Item("CRED").Total = .Item("CRED").Total / mSECUENCIASRESTANTES


                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' Unlike d_51_ISPT_, "SUBS" is not part of the net. The captured "51" and "51A"
                ' overrides below clear the other concept after applying their Cap, and because
                ' "51A" is checked last, it wins when both are captured.
                mRESULT = .Item("IMP1").Total - .Item("CRED").Total
                If mRESULT > 0 Then
                    .Item("51").Total = mRESULT
                    .Item("51A").Total = 0
                ElseIf mRESULT < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mRESULT
                End If

                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado = True Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " & ex.Message)
        End Try
    End Function


End Class
