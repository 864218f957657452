' Computes payroll concept totals and writes them back into the shared CLS_COLLECTION_CONCEPTOS,
' keyed by concept code, instead of returning a value. Each routine first checks Capturado: a
' captured amount from Cap1, or from the first nonzero of Cap1 to Cap3, takes the place of the
' computed one. Otherwise the total is derived from the worker, the period, the global gPARAMS02
' settings, global DataTables of absence records, or other concepts' totals. Those other totals
' (56, 08A, 31, EX31, 31A, PGR3) must already be computed before these routines run. Any exception
' is shown in a MessageBox and swallowed, which leaves the concept's Total at whatever value it
' held.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_LORVAVEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region " Seguro de Infonavit "
    '=================================================
    '66 SEGURO DE INFONAVIT 
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            ' Concept 66 is charged only while concept 56 has a nonzero Total, so
                            ' 56 has to be calculated first; otherwise 66 is forced to zero.
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                ' For a captured 66, the first nonzero of Cap1, Cap2 and Cap3
                                ' wins; if all three are zero the Else copies Cap1, which is then
                                ' zero.
                                If mCONCEPTOS.Item("66").Capturado Then
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    ' The innermost With is mANUALES, so this .Item reads concept
                                    ' 66 from the annual collection, whose AcumuladoBimestral is
                                    ' the amount already charged in the bimester; the result is
                                    ' written to the period collection.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        ' Mid-bimester periods charge an equal slice; the closing
                                        ' period charges whatever is still missing, so
                                        ' under-collection is caught up. Example: policy 100 over
                                        ' 4 periods gives 25 per period; if only 70 has
                                        ' accumulated by the last period, it charges 30.
                                        If mPERIODO.IsBimestreFin Then
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit _
                                            - .Item("66").AcumuladoBimestral
                                        Else
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit _
                                            / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        ' Once the accumulated amount reaches or passes the policy
                                        ' amount, nothing more is charged in the bimester.
                                        mCONCEPTOS.Item("66").Total = 0
                                    End If
                                End If
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is only displayed; the caller gets no signal and concept 66 keeps its
            ' previous Total.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Responsabilidades y Duplicado de Gafete "
    ''' <summary>
    ''' Only the captured value is used; when 68 is not captured its Total is left untouched, not
    ''' reset to zero.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as concept 68: a captured Cap1 becomes the Total, otherwise Total is not
    ''' modified.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 84: only Cap1 is consulted, even if Cap2 or Cap3 hold a value.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only pattern for concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
   

    ''' <summary>
    ''' Same captured-only pattern for concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PTUs"
    ''' <summary>
    ''' Computes concept 51B as the sum of an estimated tax on three amounts (08A, 31 net of EX31,
    ''' and 31A), each included only when its concept's Reglamento is 86. The estimate uses the
    ''' marginal tax that a monthly share of the amount adds on top of the monthly base. That rate
    ''' is then applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSueldoDiario As Double, mMes_31_Dias As Integer
        Dim mImpuestosPago1 As New CLS_IMPUESTOS
        Dim mImpuestosPago2 As New CLS_IMPUESTOS
        Dim mImpuestosPTUs As New CLS_IMPUESTOS
        Dim mTotalGravado_PTU As Double, mPTU As Double, mDiasNomina As Double, mPTUxDia As Double
        Dim mImpuestoPTUxDia As Double, mPTU_ISPT As Double, mSDOenPTU As Double
        Dim mPTU_ExentoPTU As Double, mGrabado_ExentoPTU As Double
        Dim mImpuestos_ExentoPTU As Double
    
        Try
            With mCONCEPTOS
                mMes_31_Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Despite the name, this is the daily salary times 30, a monthly base; a daily
                ' salary of 300 gives 9000.
                mSueldoDiario = mTRABAJADOR.SueldoDiario * 30
                mPTU_ISPT = 0
                mImpuestoPTUxDia = 0
                ' Baseline tax on the monthly base alone; each block below subtracts it to isolate
                ' the tax caused by the extra amount.
                mImpuestosPago1.CalculoReglamento113_(mSueldoDiario)

                ' A captured 51B uses Cap1 only and skips the whole estimate.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'PTUa & ExPTUa
                    If .Item("08A").Reglamento = 86 Then
                        ' Unlike the other two blocks, this result goes into mImpuestoPTUxDia with
                        ' plain assignment, not into the running mPTU_ISPT sum.
                        mPTU = .Item("08A").Total
                        ' Monthly share of the amount: divide by 365 days and scale to a 30.4-day
                        ' month. Example: 3650 gives 3650 / 365 * 30.4 = 304.
                        mPTU_ExentoPTU = mPTU / 365 * 30.4

                        mTotalGravado_PTU = mSueldoDiario + mPTU_ExentoPTU

                        ' The same CLS_IMPUESTOS instance is reused by all three blocks; its ISPT
                        ' is read immediately after each call, before the next block recalculates
                        ' it.
                        mImpuestosPTUs.CalculoReglamento113_(mTotalGravado_PTU)
                        mImpuestos_ExentoPTU = mImpuestosPTUs.ISPT - mImpuestosPago1.ISPT

                        ' The guard skips the division when the share is zero, which happens when
                        ' the source total is zero.
                        If mPTU_ExentoPTU <> 0 Then
                            ' Effective marginal rate on the monthly share. Example: if the extra
                            ' tax on 304 is 60, the rate is about 0.197, and applied to the full
                            ' 3650 it gives about 720.
                            mPTUxDia = mImpuestos_ExentoPTU / mPTU_ExentoPTU
                            mImpuestoPTUxDia = mPTU * mPTUxDia
                        Else
                            mImpuestoPTUxDia = 0
                        End If

                    Else
                        mImpuestoPTUxDia = 0
                    End If

                    'ANUAL
                    If .Item("31").Reglamento = 86 Then
                        ' For concept 31 only the part above EX31 is taxed; when EX31 exceeds 31,
                        ' mPTU and everything derived from it go negative.
                        mPTU = .Item("31").Total - .Item("EX31").Total
                        mPTU_ExentoPTU = mPTU / 365 * 30.4

                        mTotalGravado_PTU = mSueldoDiario + mPTU_ExentoPTU

                        ' Same marginal-rate method as the 08A block, but the result is
                        ' accumulated into mPTU_ISPT.
                        mImpuestosPTUs.CalculoReglamento113_(mTotalGravado_PTU)
                        mImpuestos_ExentoPTU = mImpuestosPTUs.ISPT - mImpuestosPago1.ISPT

                        If mPTU_ExentoPTU <> 0 Then
                            mPTUxDia = mImpuestos_ExentoPTU / mPTU_ExentoPTU
                            mPTU_ISPT += mPTU * mPTUxDia
                        Else
                            mPTU_ISPT += 0
                        End If

                    Else
                        mPTU_ISPT += 0
                    End If

                    'Aginaldo
                    If .Item("31A").Reglamento = 86 Then
                        ' The 31A amount is taken whole, with no exempt part subtracted.
                        mPTU = .Item("31A").Total
                        mPTU_ExentoPTU = mPTU / 365 * 30.4

                        mTotalGravado_PTU = mSueldoDiario + mPTU_ExentoPTU

                        ' Third reuse of the shared tax object, with the same marginal-rate steps
                        ' as above.
                        mImpuestosPTUs.CalculoReglamento113_(mTotalGravado_PTU)
                        mImpuestos_ExentoPTU = mImpuestosPTUs.ISPT - mImpuestosPago1.ISPT

                        If mPTU_ExentoPTU <> 0 Then
                            mPTUxDia = mImpuestos_ExentoPTU / mPTU_ExentoPTU
                            mPTU_ISPT += mPTU * mPTUxDia
                        Else
                            mPTU_ISPT += 0
                        End If

                    Else
                        mPTU_ISPT += 0
                    End If

                    ' The final value combines the 08A result with the accumulated 31 and 31A
                    ' results.
                    .Item("51B").Total = mPTU_ISPT + mImpuestoPTUxDia
                    ' A negative sum, for instance from a negative 31 minus EX31 amount, is
                    ' floored at zero so 51B never carries a negative amount.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region " Participacion de los trabajadores en las utilidades de la empresa."
    'Por la parte proporcional a los dos ultimos meses del periodo
    'PTU  DIARIO  30.4
    'PTUd = PTU / (365 x 30.4)
    'ISPT PTU = (SDI + PTUd + Gravable) - SDI - Gravable - ISPT 
    'EF: Base Fiscal = Sueldo Base Diario * 30.4
    'EF: ISPT = Buscar (ISPT( Base Fiscal))

    '51xx Iimpuesto por la parte proporcional del SDO que recibe en la PTU del 
    '   trabajador derivado de 2 meses de PTU por reglamento 79
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes concept 51C as the worker's average monthly tax rate applied to the PGR3 total,
        ' unless an amount was captured. The mSALDOS parameter is not read.
        Dim mSueldoMensual As Double, mMes_31_Dias As Integer
        Dim mTasaISPT As Double = 0, mImpuestoSDO As Double
        Dim mPGR3 As Double
        Dim cmConcepto As CLS_CONCEPTO
        Dim mImpuestos As New CLS_IMPUESTOS
        Try
            cmConcepto = mCONCEPTOS.Item("51C")
            With cmConcepto
                ' Captured case: the first nonzero of Cap1, Cap2 and Cap3 becomes the Total, and
                ' all zeros give an explicit 0.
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
                    ' The month length comes from the period's start date, so the monthly salary
                    ' uses 28 to 31 days rather than a fixed 30.
                    mMes_31_Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Example: a daily salary of 300 in a 31-day month gives 9300.
                    mSueldoMensual = mTRABAJADOR.SueldoDiario * mMes_31_Dias
                    mImpuestos.CalculoReglamento113_(mSueldoMensual)
                    ' Average rate = tax / salary. A daily salary of zero makes this divisor zero,
                    ' so SueldoDiario must be nonzero for a meaningful rate.
                    mTasaISPT = mImpuestos.ISPT / mSueldoMensual
                    ' PGR3 must be computed before this routine; its current Total is the base
                    ' that gets taxed.
                    mPGR3 = mCONCEPTOS.Item("PGR3").Total
                    ' Example: tax 930 on 9300 is a rate of 0.10, and a PGR3 total of 2000 gives
                    ' 200.
                    mImpuestoSDO = mPGR3 * mTasaISPT
                    .Total = mImpuestoSDO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Inasistencias"

    ''' <summary>
    ''' Counts the unjustified-absence rows of type F in gdtFALTAS for this worker inside the period
    ''' window and stores the count in DIASF. The value is the number of matching rows, one per
    ''' recorded absence.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFINICIAL As Date, mFFINAL As Date, mNumRegistros As Integer = 0
        Dim mRows() As DataRow
        Dim mSelect As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' A captured DIASF keeps its Cap1 and no table lookup is done.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' The count is only produced when PagoVigencia is "NO"; with any other
                            ' setting, an uncaptured DIASF keeps its previous Cap1 and Total.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Verifica si es por vigencia, para ver si se pagara
                                '   reduciendo la fecha de inicio
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ' Setting "A" takes the absence cut-off dates instead of the
                                    ' period's own dates, so absences can be counted over a window
                                    ' shifted from the pay period.
                                    mFINICIAL = .FechaCorteInicial
                                    mFFINAL = .FechaCorteFinal
                                Else
                                    mFINICIAL = .FechaInicial
                                    mFFINAL = .FechaFinal
                                End If
                                'Bloque de Vigencia
                                If mTRABAJADOR.FechaUltimoMov >= mFINICIAL And mTRABAJADOR.FechaUltimoMov <= mFFINAL Then
                                    mFINICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Single quotes in the worker key are doubled so the key stays one
                                ' literal in the DataTable.Select expression; the dates are
                                ' inserted as dd/MM/yyyy text and compared with fha194 by that
                                ' expression engine.
                                mSelect = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" _
                                & Format(mFINICIAL, "dd/MM/yyyy") _
                                & "' and fha194<='" & Format(mFFINAL, "dd/MM/yyyy") & "') and (tipo ='F')"
                                mRows = gdtFALTAS.Select(mSelect)
                                mNumRegistros = mRows.Length
                                ' For payroll type "1" the count is capped at 6; other payroll
                                ' types keep the full count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNumRegistros > 6 Then mNumRegistros = 6
                                ' The computed count is written to Cap1 as well as Total.
                                ' Capturado is not set, so the next run recalculates it.
                                mCONCEPTOS.Item("DIASF").Cap1 = mNumRegistros
                                mCONCEPTOS.Item("DIASF").Total = mNumRegistros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave rows of type PP for the worker. Unlike its neighbours, it has no
    ''' PagoVigencia check, reads gdtAUSENTISMOSc instead of gdtFALTAS, and has no cap of 6.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFINICIAL As Date, mFFINAL As Date, mNumRegistros As Integer = 0
        Dim mRows() As DataRow
        Dim mSelect As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            'Verifica si es por vigencia, para ver si se pagara
                            '   reduciendo la fecha de inicio
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFINICIAL = .FechaCorteInicial
                                mFFINAL = .FechaCorteFinal
                            Else
                                mFINICIAL = .FechaInicial
                                mFFINAL = .FechaFinal
                            End If
                            'Bloque de Vigencia
                            If mTRABAJADOR.FechaUltimoMov >= mFINICIAL And mTRABAJADOR.FechaUltimoMov <= mFFINAL Then
                                mFINICIAL = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Same quoted filter as the DIASF routine, but with tipo 'PP'.
                            mSelect = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" _
                            & Format(mFINICIAL, "dd/MM/yyyy") _
                            & "' and fha194<='" & Format(mFFINAL, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            mRows = gdtAUSENTISMOSc.Select(mSelect)
                            mNumRegistros = mRows.Length
                            ' The count goes into both Cap1 and Total, without the payroll-type
                            ' cap.
                            mCONCEPTOS.Item("DPXP").Cap1 = mNumRegistros
                            mCONCEPTOS.Item("DPXP").Total = mNumRegistros
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows with classification E in gdtINCAPACIDADES. This table is filtered on
    ''' CLAVE_TRABAJADOR and FECHA instead of cve146 and fha194.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFINICIAL As Date, mFFINAL As Date, mNumRegistros As Integer = 0
        Dim mRows() As DataRow
        Dim mSelect As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' Skipped entirely unless PagoVigencia is "NO", which leaves an
                            ' uncaptured DINCAP unchanged.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Verifica si es por vigencia, para ver si se pagara
                                '   reduciendo la fecha de inicio
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFINICIAL = .FechaCorteInicial
                                    mFFINAL = .FechaCorteFinal
                                Else
                                    mFINICIAL = .FechaInicial
                                    mFFINAL = .FechaFinal
                                End If
                                'Bloque de Vigencia
                                If mTRABAJADOR.FechaUltimoMov >= mFINICIAL And mTRABAJADOR.FechaUltimoMov <= mFFINAL Then
                                    mFINICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Both tipo 'I' and clasificacion 'E' must match; the M and T
                                ' routines below differ only in the classification letter and the
                                ' target concept.
                                mSelect = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" _
                                & Format(mFINICIAL, "dd/MM/yyyy") _
                                & "' and FECHA<='" & Format(mFFINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                mRows = gdtINCAPACIDADES.Select(mSelect)
                                mNumRegistros = mRows.Length
                                ' Same cap of 6 for payroll type "1" as the absence counts.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNumRegistros > 6 Then mNumRegistros = 6
                                mCONCEPTOS.Item("DINCAP").Cap1 = mNumRegistros
                                mCONCEPTOS.Item("DINCAP").Total = mNumRegistros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as DINCAP, but counting classification M rows into DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFINICIAL As Date, mFFINAL As Date, mNumRegistros As Integer = 0
        Dim mRows() As DataRow
        Dim mSelect As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            ' With any PagoVigencia value other than "NO", DIASM is left as it
                            ' was.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Verifica si es por vigencia, para ver si se pagara
                                '   reduciendo la fecha de inicio
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFINICIAL = .FechaCorteInicial
                                    mFFINAL = .FechaCorteFinal
                                Else
                                    mFINICIAL = .FechaInicial
                                    mFFINAL = .FechaFinal
                                End If
                                'Bloque de Vigencia
                                If mTRABAJADOR.FechaUltimoMov >= mFINICIAL And mTRABAJADOR.FechaUltimoMov <= mFFINAL Then
                                    mFINICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only the classification letter 'M' distinguishes this filter
                                ' from the DINCAP one.
                                mSelect = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" _
                                & Format(mFINICIAL, "dd/MM/yyyy") _
                                & "' and FECHA<='" & Format(mFFINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                mRows = gdtINCAPACIDADES.Select(mSelect)
                                mNumRegistros = mRows.Length
                                ' Capped at 6 for payroll type "1".
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNumRegistros > 6 Then mNumRegistros = 6
                                mCONCEPTOS.Item("DIASM").Cap1 = mNumRegistros
                                mCONCEPTOS.Item("DIASM").Total = mNumRegistros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as DINCAP, but counting classification T rows into DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFINICIAL As Date, mFFINAL As Date, mNumRegistros As Integer = 0
        Dim mRows() As DataRow
        Dim mSelect As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            ' With any PagoVigencia value other than "NO", DIAST is left as it
                            ' was.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Verifica si es por vigencia, para ver si se pagara
                                '   reduciendo la fecha de inicio
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFINICIAL = .FechaCorteInicial
                                    mFFINAL = .FechaCorteFinal
                                Else
                                    mFINICIAL = .FechaInicial
                                    mFFINAL = .FechaFinal
                                End If
                                'Bloque de Vigencia
                                If mTRABAJADOR.FechaUltimoMov >= mFINICIAL And mTRABAJADOR.FechaUltimoMov <= mFFINAL Then
                                    mFINICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Classification 'T' selects these incapacity rows.
                                mSelect = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" _
                                & Format(mFINICIAL, "dd/MM/yyyy") _
                                & "' and FECHA<='" & Format(mFFINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                mRows = gdtINCAPACIDADES.Select(mSelect)
                                mNumRegistros = mRows.Length
                                ' Capped at 6 for payroll type "1", like the other incapacity
                                ' counts.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNumRegistros > 6 Then mNumRegistros = 6
                                mCONCEPTOS.Item("DIAST").Cap1 = mNumRegistros
                                mCONCEPTOS.Item("DIAST").Total = mNumRegistros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type O in gdtFALTAS into DIASO, using the absence cut-off setting and the
    ''' same window rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFINICIAL As Date, mFFINAL As Date, mNumRegistros As Integer = 0
        Dim mRows() As DataRow
        Dim mSelect As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            ' With any PagoVigencia value other than "NO", an uncaptured DIASO is
                            ' not updated.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Verifica si es por vigencia, para ver si se pagara
                                '   reduciendo la fecha de inicio
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFINICIAL = .FechaCorteInicial
                                    mFFINAL = .FechaCorteFinal
                                Else
                                    mFINICIAL = .FechaInicial
                                    mFFINAL = .FechaFinal
                                End If
                                'Bloque de Vigencia
                                If mTRABAJADOR.FechaUltimoMov >= mFINICIAL And mTRABAJADOR.FechaUltimoMov <= mFFINAL Then
                                    mFINICIAL = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter is identical to the DIASF one except for tipo 'O', so
                                ' the same absence table feeds both concepts.
                                mSelect = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" _
                                & Format(mFINICIAL, "dd/MM/yyyy") _
                                & "' and fha194<='" & Format(mFFINAL, "dd/MM/yyyy") & "') and (tipo ='O')"
                                mRows = gdtFALTAS.Select(mSelect)
                                mNumRegistros = mRows.Length
                                ' Capped at 6 for payroll type "1".
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNumRegistros > 6 Then mNumRegistros = 6
                                mCONCEPTOS.Item("DIASO").Cap1 = mNumRegistros
                                mCONCEPTOS.Item("DIASO").Total = mNumRegistros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type P in gdtFALTAS into DIASP, following the same steps as DIASF and DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFINICIAL As Date, mFFINAL As Date, mNumRegistros As Integer = 0
        Dim mRows() As DataRow
        Dim mSelect As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            ' With any PagoVigencia value other than "NO", DIASP keeps its
                            ' previous Cap1 and Total.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Verifica si es por vigencia, para ver si se pagara
                                '   reduciendo la fecha de inicio
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFINICIAL = .FechaCorteInicial
                                    mFFINAL = .FechaCorteFinal
                                Else
                                    mFINICIAL = .FechaInicial
                                    mFFINAL = .FechaFinal
                                End If
                                'Bloque de Vigencia
                                If mTRABAJADOR.FechaUltimoMov >= mFINICIAL And mTRABAJADOR.FechaUltimoMov <= mFFINAL Then
                                    mFINICIAL = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Tipo 'P' is the only difference from the DIASF and DIASO
                                ' filters. Since the type column is compared for equality, the
                                ' 'PP' rows of the other table are a separate code, not a match
                                ' here.
                                mSelect = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" _
                                & Format(mFINICIAL, "dd/MM/yyyy") _
                                & "' and fha194<='" & Format(mFFINAL, "dd/MM/yyyy") & "') and (tipo ='P')"
                                mRows = gdtFALTAS.Select(mSelect)
                                mNumRegistros = mRows.Length
                                ' Capped at 6 for payroll type "1" before it is stored in Cap1 and
                                ' Total.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNumRegistros > 6 Then mNumRegistros = 6
                                mCONCEPTOS.Item("DIASP").Cap1 = mNumRegistros
                                mCONCEPTOS.Item("DIASP").Total = mNumRegistros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

#End Region

End Class
