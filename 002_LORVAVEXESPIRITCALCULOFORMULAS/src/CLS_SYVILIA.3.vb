' Computes individual payroll concepts for one worker and one period. Each method reads capture
' fields from a shared concept collection and writes back Total, Exento and Gravado. Many methods
' take the first nonzero of Cap1, Cap2 and Cap3 as the amount. Others derive the amount from the
' worker's daily wage, day counts held in other concepts, or rates in gPARAMS02. Several add their
' result into accumulator concepts in the same collection (PGR1, PGR2, PGR3, EXEN), so the
' concepts they read, such as 01, 02, DVIG and DVAC, must already be computed. The exempt part of
' 30 and 31 is capped by multiples of GetSalarioMinimo_; each method catches any exception, shows
' it in a message box and returns without rethrowing.
Imports LORVAVEX.ESPIRIT.CALCULO.ACCESO_A_DATOS

Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO

    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Picks the first nonzero capture in the order Cap1, Cap2, Cap3; for example Cap1
                ' 0, Cap2 250, Cap3 90 gives a Total of 250. When all three are zero, Total keeps
                ' whatever value it already had, and that value is still added to PGR1.
                If (.Item("24").Cap1 <> 0.0) Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf (.Item("24").Cap2 <> 0.0) Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf (.Item("24").Cap3 <> 0.0) Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                ' PGR1 is added to, not assigned, so it sums every concept routed through it;
                ' running this method twice in one calculation counts concept 24 twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24").Total
                ' The concept is wholly taxable: Exento is forced to zero, so Gravado equals
                ' Total.
                .Item("24").Exento = 0.0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            ' On failure the message is shown and the method simply returns; any fields already
            ' written to the collection before the failure keep their new values.
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero selection, PGR1 accumulation and fully taxable split as
    ''' p_24_LIDER_DE_SERVICIO_, applied to concept 24A.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("24A").Cap1 <> 0.0) Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf (.Item("24A").Cap2 <> 0.0) Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf (.Item("24A").Cap3 <> 0.0) Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24A").Total
                .Item("24A").Exento = 0.0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero selection, PGR1 accumulation and fully taxable split as
    ''' p_24_LIDER_DE_SERVICIO_, applied to concept 27.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("27").Cap1 <> 0.0) Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf (.Item("27").Cap2 <> 0.0) Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf (.Item("27").Cap3 <> 0.0) Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27").Total
                .Item("27").Exento = 0.0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero selection, PGR1 accumulation and fully taxable split as
    ''' p_24_LIDER_DE_SERVICIO_, applied to concept 29.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("29").Cap1 <> 0.0) Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf (.Item("29").Cap2 <> 0.0) Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf (.Item("29").Cap3 <> 0.0) Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
                .Item("29").Exento = 0.0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable, so a derived class can replace this computation; mANUALES supplies the yearly
    ''' EX30 accumulation that limits the exemption.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 counts days and is multiplied by the daily wage, while Cap2
                ' is taken as a ready amount. With both zero the Total is reset to 0, and Cap3 is
                ' never consulted.
                If .Item("30").Capturado Then
                    If (.Item("30").Cap1 <> 0.0) Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario()
                    ElseIf (.Item("30").Cap2 <> 0.0) Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0.0
                    End If
                Else
                    ' Not captured: Cap1 is still read as a day count, so a zero Cap1 yields a
                    ' zero Total.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario()
                End If

                Dim mMONTOEXENTO As Double, mSMGVG As Double
                ' The exemption ceiling is 30 times the value from GetSalarioMinimo_, less what
                ' EX30 has already accumulated over the year in mANUALES.
                mSMGVG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mMONTOEXENTO = mSMGVG - mANUALES.Item("EX30").AcumuladoAnual

                ' Clamped at zero, so a ceiling that is already used up can never produce a
                ' negative exemption.
                mMONTOEXENTO = IIf(mMONTOEXENTO < 0.0, 0, mMONTOEXENTO)

                ' Example: GetSalarioMinimo_ of 100 gives a ceiling of 3000; with 1200 already
                ' accumulated, 1800 remains. A Total of 2500 then gives EX30 1800, Exento 1800,
                ' Gravado 700, and 700 added to PGR2.
                If .Item("30").Total > mMONTOEXENTO Then
                    .Item("EX30").Total = mMONTOEXENTO
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mMONTOEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' A Total at or below the remaining exemption is wholly exempt, so PGR2
                    ' receives 0 and Gravado is 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When 30 is not captured, this prorates the yearly entitlement over the days from the start
    ''' date to FechaBaja. The exemption split that follows is the same as in p_30_AGUINALDO_.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mAGUINALDO As Double, mPERIODOS As Integer, mDIMEN As Integer, mAUSENTISMOS As Integer
                Dim mMONTO As Double
                Dim mAUSENTISMOTABLE As DataTable
                Dim mFI As Date
                ' Unlike p_30_AGUINALDO_, a captured Cap1 here is used directly as the amount and
                ' is not multiplied by the daily wage.
                If .Item("30").Capturado Then
                    If (.Item("30").Cap1 <> 0.0) Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf (.Item("30").Cap2 <> 0.0) Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0.0
                    End If
                Else
                    ' The proration never starts before January 1 of the leaving year. A worker
                    ' hired later in the year starts from the hire date.
                    mFI = "01/01/" & mTRABAJADOR.FechaBaja.Year().ToString
                    If (mTRABAJADOR.FechaIngreso >= mFI) Then
                        mFI = mTRABAJADOR.FechaIngreso
                    End If
                    ' mAUSENTISMOS keeps its default of 0 when no absence table is returned, so no
                    ' days are deducted.
                    mAUSENTISMOTABLE = mTRABAJADOR.GetAusentismos()
                    If Not mAUSENTISMOTABLE Is Nothing Then
                        Dim mSQLAUSENTISMOS As String
                        Dim mROWS() As DataRow
                        ' Counts rows dated between the start date and FechaBaja, both ends
                        ' included, whose type is one of the four listed codes. Dates are written
                        ' as #MM/dd/yyyy# literals, the date form that DataTable.Select
                        ' expressions parse.
                        mSQLAUSENTISMOS = "(fecha_ausentismo>=#" & Format(mFI, "MM/dd/yyyy") & "#) AND " & _
                                          "(fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                          "(tipo_ausentismo IN ('F','P','X','S'))"
                        mROWS = mAUSENTISMOTABLE.Select(mSQLAUSENTISMOS)
                        ' Each matching row counts as one day, so two rows on the same date deduct
                        ' two days.
                        mAUSENTISMOS = mROWS.Length
                    End If

                    ' Counts both ends of the range by subtracting absences and then adding 1.
                    ' Example: a start date and FechaBaja 30 days apart with 2 absences give 30 -
                    ' 2 + 1 = 29 days. A FechaBaja before the start date gives 0.
                    mDIMEN = DateDiff(DateInterval.Day, mFI, mTRABAJADOR.FechaBaja)
                    mDIMEN -= mAUSENTISMOS
                    If (mTRABAJADOR.FechaBaja >= mFI) Then
                        mDIMEN += 1
                    Else
                        mDIMEN = 0
                    End If

                    ' PrestacionAguinaldo is spread over 365 days. Example: 15 / 365 over 29 days
                    ' gives a Cap1 of about 1.19 days, and with a daily wage of 500 a Total of
                    ' about 595.89.
                    mAGUINALDO = mTRABAJADOR.PrestacionAguinaldo() / 365
                    mPERIODOS = mDIMEN

                    mMONTO = mAGUINALDO * mPERIODOS * mTRABAJADOR.SueldoDiario
                    ' Cap1 is overwritten with the prorated day count, replacing any earlier
                    ' value.
                    .Item("30").Cap1 = mAGUINALDO * mPERIODOS
                    .Item("30").Total = mMONTO
                End If
                ' Same split as p_30_AGUINALDO_: the ceiling is 30 times GetSalarioMinimo_ less
                ' the yearly EX30 accumulation, clamped at zero, and any excess goes to PGR2.
                Dim mMONTOEXENTO As Double, mSMGVG As Double
                mSMGVG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mMONTOEXENTO = mSMGVG - mANUALES.Item("EX30").AcumuladoAnual

                mMONTOEXENTO = IIf(mMONTOEXENTO < 0.0, 0, mMONTOEXENTO)
                If .Item("30").Total > mMONTOEXENTO Then
                    .Item("EX30").Total = mMONTOEXENTO
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mMONTOEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSMGV As Double
        Try
            With mCONCEPTOS
                ' Only a captured concept gets a new Total here. Otherwise the Total that 31
                ' already holds is split as it stands.
                If .Item("31").Capturado Then
                    If (.Item("31").Cap1 <> 0.0) Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf (.Item("31").Cap2 <> 0.0) Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf (.Item("31").Cap3 <> 0.0) Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0.0
                    End If
                End If

                ' The ceiling is 15 times GetSalarioMinimo_. Unlike concept 30, it is not reduced
                ' by any yearly accumulation, so it applies in full on every call.
                mSMGV = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' Example: a ceiling of 1500 and a Total of 2000 give EX31 1500, Exento 1500,
                ' Gravado 500, and 500 added to PGR3. A Total of 1200 is wholly exempt and adds 0.
                If .Item("31").Total > mSMGV Then
                    .Item("EX31").Total = mSMGV
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mSMGV
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero selection, PGR1 accumulation and fully taxable split as
    ''' p_24_LIDER_DE_SERVICIO_, applied to concept 31A.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("31A").Cap1 <> 0.0) Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf (.Item("31A").Cap2 <> 0.0) Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf (.Item("31A").Cap3 <> 0.0) Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total
                .Item("31A").Exento = 0.0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero selection, PGR1 accumulation and fully taxable split as
    ''' p_24_LIDER_DE_SERVICIO_, applied to concept 31B.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("31B").Cap1 <> 0.0) Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf (.Item("31B").Cap2 <> 0.0) Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf (.Item("31B").Cap3 <> 0.0) Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31B").Total
                .Item("31B").Exento = 0.0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Explicit mCONCEPTOS references and the With shorthand reach the same collection.
                ' A captured value takes Cap1, then Cap2, otherwise 0; when not captured, the
                ' existing Total is kept.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If (mCONCEPTOS.Item("32B").Cap1 <> 0.0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf (mCONCEPTOS.Item("32B").Cap2 <> 0.0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0.0
                    End If
                End If
                ' Wholly taxable, and added to PGR2, the same accumulator that receives the
                ' taxable excess of concept 30.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0.0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO, mDIASPAGADO As Double
        Try
            mCONCEPTO = mCONCEPTOS.Item("40")
            If mCONCEPTO.Capturado Then
                If (mCONCEPTO.Cap1 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf (mCONCEPTO.Cap2 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf (mCONCEPTO.Cap3 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0
                End If
            Else
                ' Paid days are the Totals of concepts 01 and 02, so those must be computed first.
                ' Example: 14 + 1 = 15 days at a PremioPuntualidadCp of 20 gives 300.
                mDIASPAGADO = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                ' Only the first character of the trimmed TipoTrabajador chooses the rate. "C"
                ' picks the Cp parameter; any other value, including an empty type, picks the Sp
                ' parameter.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    mCONCEPTO.Total = mDIASPAGADO * gPARAMS02.PremioPuntualidadCp
                Else
                    mCONCEPTO.Total = mDIASPAGADO * gPARAMS02.PremioPuntualidadSp
                End If
            End If
            ' Wholly taxable whether the amount was captured or computed.
            mCONCEPTO.Exento = 0.0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO, mDIASPAGADO As Double
        Try
            mCONCEPTO = mCONCEPTOS.Item("41")
            If mCONCEPTO.Capturado Then
                If (mCONCEPTO.Cap1 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf (mCONCEPTO.Cap2 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf (mCONCEPTO.Cap3 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0
                End If
            Else
                ' Same paid-day base and type test as p_40_PremioPuntualidad, but using the
                ' attendance rates from gPARAMS02.
                mDIASPAGADO = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                    mCONCEPTO.Total = mDIASPAGADO * gPARAMS02.PremioAsistenciaCp
                Else
                    mCONCEPTO.Total = mDIASPAGADO * gPARAMS02.PremioAsistenciaSp
                End If
            End If
            mCONCEPTO.Exento = 0.0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured 42 honours only Cap1. That branch leaves EX42, EXEN, Exento and
                ' Gravado untouched.
                If mCONCEPTOS.Item("42").Capturado Then
                    If (mCONCEPTOS.Item("42").Cap1 <> 0.0) Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    Else
                        mCONCEPTOS.Item("42").Total = 0.0
                    End If
                Else
                    Dim mSALARIO_DIARIO As Double
                    Dim mMAXIMO_EXENTO As Double
                    Dim mLIMITE_DIAS As Integer
                    Dim mDIAS_TRABAJADOS As Integer
                    Dim mPORCENTAJE As Double
                    Dim mCALCULO As Double

                    mSALARIO_DIARIO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The ceiling is daily value × 30.4166 × 10 × 13%, then halved. Example: 100
                    ' gives 100 × 30.4166 × 10 × 0.13 / 2 ≈ 1977.08.
                    mMAXIMO_EXENTO = mSALARIO_DIARIO * 30.4166 * 10 * (13 / 100)
                    mMAXIMO_EXENTO = mMAXIMO_EXENTO / 2

                    mLIMITE_DIAS = mPERIODO.Dias
                    ' Days worked are the Totals of DVIG, DVAC and 02. The sum is converted to
                    ' Integer on assignment, so a fractional sum is rounded to a whole number.
                    mDIAS_TRABAJADOS = mCONCEPTOS.Item("DVIG").Total + _
                                       mCONCEPTOS.Item("DVAC").Total + _
                                       mCONCEPTOS.Item("02").Total

                    ' The test letter here is "S", which picks FondoAhorroSp; every other type,
                    ' including an empty one, gets FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPORCENTAJE = gPARAMS02.FondoAhorroSp
                    Else
                        mPORCENTAJE = gPARAMS02.FondoAhorroCp
                    End If

                    ' A trial amount for the full period chooses the formula. Example: wage 500,
                    ' 15 period days and 13% give 975, which is below 1977.08, so the amount is
                    ' 500 × 0.13 × days worked (910 for 14 days). Above the ceiling, the ceiling
                    ' is split per period day and multiplied by days worked. A zero-day period
                    ' always takes the first branch, because its trial amount is 0.
                    mCALCULO = mTRABAJADOR.SueldoDiario * mLIMITE_DIAS * mPORCENTAJE
                    If mCALCULO <= mMAXIMO_EXENTO Then
                        mCALCULO = mTRABAJADOR.SueldoDiario * mPORCENTAJE * mDIAS_TRABAJADOS
                    Else
                        mCALCULO = mMAXIMO_EXENTO / mLIMITE_DIAS * mDIAS_TRABAJADOS
                    End If

                    ' The whole amount is exempt: EX42 mirrors it, EXEN accumulates it, and
                    ' Gravado comes out as 0.
                    mCONCEPTOS.Item("42").Total = mCALCULO
                    mCONCEPTOS.Item("EX42").Total = mCALCULO
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX42").Total
                    mCONCEPTOS.Item("42").Exento = mCALCULO
                    mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.Item("42A")
            ' Only captured values set Total, in the order Cap1, Cap2, Cap3. The concept is then
            ' given zero Exento and zero Gravado, so it adds to neither part.
            If mCONCEPTO.Capturado Then
                If (mCONCEPTO.Cap1 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf (mCONCEPTO.Cap2 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf (mCONCEPTO.Cap3 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0
                End If
            End If
            mCONCEPTO.Exento = 0.0
            mCONCEPTO.Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture handling as p_42A_InteresesFondoAhorro, applied to concept 44, and it also
    ''' leaves both Exento and Gravado at zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.Item("44")
            If mCONCEPTO.Capturado Then
                If (mCONCEPTO.Cap1 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf (mCONCEPTO.Cap2 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf (mCONCEPTO.Cap3 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0
                End If
            End If
            mCONCEPTO.Exento = 0.0
            mCONCEPTO.Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.Item("44A")
            ' Only Total is set here; Exento and Gravado keep whatever values they already had.
            If mCONCEPTO.Capturado Then
                If (mCONCEPTO.Cap1 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf (mCONCEPTO.Cap2 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf (mCONCEPTO.Cap3 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.Item("43")
            ' Captured values take the first nonzero of Cap1, Cap2 and Cap3, otherwise 0. Exento
            ' and Gravado are not set in either branch.
            If mCONCEPTO.Capturado Then
                If (mCONCEPTO.Cap1 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf (mCONCEPTO.Cap2 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf (mCONCEPTO.Cap3 <> 0.0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0.0
                End If
            Else
                ' When not captured, Total is the yearly accumulation of 54 less half of the
                ' current Total of 71, both read from mCONCEPTOS. Example: 6000 - 800 / 2 = 5600.
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
End Class
