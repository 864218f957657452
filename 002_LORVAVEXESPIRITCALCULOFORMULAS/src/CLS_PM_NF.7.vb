' Computes payroll concepts for one worker and one period by reading and writing entries of the
' shared concept collection, keyed by code. Every method first honours a captured value: when an
' entry's Capturado flag is set, its Total is copied from Cap1 and the method writes nothing else.
' The 51B and 51C methods derive a withholding from the ISPT that a tax object reports for a
' monthly salary, so the 08A, 31, EX31, 31A and PGR3 totals must already be computed. The
' day-counting methods build a date window from the period and global parameters, then count
' matching rows in global absence tables. They cap the count by period category or payroll type
' and store it in both Cap1 and Total.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_INICIALIZA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_DATA
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_LOGICA

Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Copies a captured amount for concept 84 into its Total. When the concept is not captured,
    ''' nothing is written and Total keeps whatever it already held. The worker and period arguments
    ''' are not read.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            ' An error is only shown in a message box. The method then returns normally, so the
            ' surrounding calculation run carries on.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same captured-only copy as concept 84, here to concept 85.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same captured-only copy as concept 84, here to concept 86.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51B as the tax on amounts marked with regulation 86: the 08A total, the 31
    ''' total net of EX31, and the 31A total. Each amount is taxed at a marginal rate measured
    ''' against a fixed 30-day salary.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)



        Dim mColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim sdo As Double
        Dim D08 As Double
        Dim D08D365 As Double
        Dim D08x30N4 As Double
        Dim SueldoMasPrima As Double
        Dim mISPT1 As Double
        Dim mISPT2 As Double
        Dim DifISPT As Double
        Dim X31ISPT As Double
        Dim X31A_ISPT As Double
        Dim ISPT_REG As Double
        Dim tCPT51B As Double
        Dim mDiasMes As Integer

        ' cImpAuxBase holds the tax on the salary alone. cImpAux1 is recalculated for each
        ' concept, so every difference below is measured against the same base.
        Dim cImpAuxBase As New CLS_IMPUESTOS
        Dim cImpAux1 As New CLS_IMPUESTOS
        Dim cImpAux2 As New CLS_IMPUESTOS


        Try
            mColConceptos = mCONCEPTOS
            mDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial),
                                                   Month(mPERIODO.FechaInicial))
            ' The monthly base is always 30 daily salaries, whatever the month's real length. For
            ' example, a daily salary of 200 gives 6000.
            sdo = mTRABAJADOR.SueldoDiario * 30
            X31ISPT = 0 : X31A_ISPT = 0
            ISPT_REG = 0
            ' The base tax is computed before the captured check. Its ISPT is subtracted in every
            ' regulation-86 branch below.
            cImpAuxBase.CalculoReglamento113SinSubsEmp_(sdo)
            With mColConceptos

                ' A captured 51B wins outright and ends the method, so none of the regulation-86
                ' amounts are read.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                    Exit Function
                End If
                ' Only a concept whose Reglamento is 86 contributes. Any other value leaves
                ' ISPT_REG at zero.
                If .Item("08A").Reglamento = 86 Then
                    D08 = .Item("08A").Total
                    ' The amount is spread to a monthly share as amount / 365 * 30.4. For example,
                    ' 3650 gives 304, so the taxed salary becomes 6000 + 304 = 6304.
                    D08D365 = D08 / 365 * 30.4
                    SueldoMasPrima = sdo + D08D365
                    cImpAux1.CalculoReglamento113SinSubsEmp_(SueldoMasPrima)
                    ' The extra tax caused by the monthly share, divided by that share, is a
                    ' marginal rate. Applying that rate to the whole amount gives the tax on the
                    ' full payment. For example, an ISPT difference of 60.8 on a share of 304
                    ' gives a rate of 0.2, so 3650 yields 730.
                    DifISPT = cImpAux1.ISPT - cImpAuxBase.ISPT
                    ' The guard keeps a zero amount from producing a 0/0 NaN rate. A zero amount
                    ' gives zero tax instead.
                    If D08D365 <> 0 Then
                        Dim tasa As Double = DifISPT / D08D365
                        ISPT_REG = D08 * tasa
                    Else
                        ISPT_REG = 0
                    End If
                Else
                    ISPT_REG = 0
                End If

                ' Concept 31 is taxed only on the part above EX31. Its guard is > 0, so a net
                ' amount of zero or less adds nothing, whereas the 08A and 31A guards only exclude
                ' exactly zero.
                If .Item("31").Reglamento = 86 Then
                    D08 = .Item("31").Total - .Item("EX31").Total
                    D08D365 = D08 / 365 * 30.4
                    SueldoMasPrima = sdo + D08D365
                    cImpAux1.CalculoReglamento113SinSubsEmp_(SueldoMasPrima)
                    DifISPT = cImpAux1.ISPT - cImpAuxBase.ISPT
                    If D08D365 > 0 Then
                        Dim tasa As Double = DifISPT / D08D365
                        X31ISPT += D08 * tasa
                    Else
                        X31ISPT += 0
                    End If
                Else
                    X31ISPT += 0
                End If

                ' 31A follows the same steps as 08A. Its result goes into the same accumulator as
                ' 31.
                If .Item("31A").Reglamento = 86 Then
                    D08 = .Item("31A").Total
                    D08D365 = D08 / 365 * 30.4
                    SueldoMasPrima = sdo + D08D365
                    cImpAux1.CalculoReglamento113SinSubsEmp_(SueldoMasPrima)
                    DifISPT = cImpAux1.ISPT - cImpAuxBase.ISPT
                    If D08D365 <> 0 Then
                        Dim tasa As Double = DifISPT / D08D365
                        X31ISPT += D08 * tasa
                    Else
                        X31ISPT += 0
                    End If
                Else
                    X31ISPT += 0
                End If

                ' The result sums both accumulators and is floored at zero, so 51B is never stored
                ' as a negative amount.
                .Item("51B").Total = X31ISPT + ISPT_REG
                If .Item("51B").Total < 0 Then .Item("51B").Total = 0
            End With

        Catch ex As Exception
            ' On error the message is shown and 51B keeps its earlier Total, because it is
            ' assigned only at the end.
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51C by applying the worker's average tax rate on a full month's salary to
    ''' the PGR3 total.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim sdo As Double
        Dim tasaISPT As Double = 0
        Dim PGR3 As Double
        Dim PGR3_ISPT As Double
        Dim tCPT51C As Double
        Dim mDiasMes As Integer
        Dim cImpAux As New CLS_IMPUESTOS


        Try
            ' Inside this block, unqualified members refer to the 51C concept. PGR3 is read
            ' through the full collection path.
            With mCONCEPTOS.Item("51C")
                If .Capturado = True Then
                    .Total = .Cap1
                    Exit Function
                End If
                ' Unlike 51B, this uses the real month length: the daily salary is multiplied by
                ' the number of days in the month of the period's start date. For example, 200 *
                ' 31 = 6200 for a period starting in a 31-day month.
                mDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial),
                                                   Month(mPERIODO.FechaInicial))
                sdo = mTRABAJADOR.SueldoDiario * mDiasMes
                ' Uses CalculoReglamento113_, not the SinSubsEmp_ variant that the 51B method
                ' calls.
                cImpAux.CalculoReglamento113_(sdo)
                ' The average rate is total ISPT divided by salary. With a zero salary the rate
                ' stays 0, so 51C becomes 0. For example, ISPT of 620 on 6200 gives 0.1, so a PGR3
                ' of 1000 yields 100.
                If sdo <> 0 Then tasaISPT = cImpAux.ISPT / sdo
                PGR3 = mCONCEPTOS.Item("PGR3").Total
                PGR3_ISPT = PGR3 * tasaISPT

                .Total = PGR3_ISPT
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only copies a captured day count for DAGU. The nested With blocks change nothing, since
    ''' every reference is fully qualified through the concept collection.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado = True Then .Item("DAGU").Total = .Item("DAGU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same captured-only copy, here to DPTU.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado = True Then .Item("DPTU").Total = .Item("DPTU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type F rows in gdtFALTAS for the worker inside a date window and stores the count in
    ''' DIASF.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cUp As CLS_APP
        Dim mBANDERA_CALCULO As Integer = 0
        Dim mLAP01 As DateTime
        Dim mLAP02 As DateTime
        Dim mNumeroDeRegistros As Integer = 0
        Dim mFiltro As String
        Dim mDiasFaltas As Integer = 0
        Dim mFalta As Long
        Dim mSelect() As Data.DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' A captured DIASF is kept as entered and the count is skipped.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1 : Exit Function

                        ' Counting happens only when the global PagoVigencia setting is exactly
                        ' "NO". For any other value the method exits and DIASF keeps its previous
                        ' Cap1 and Total.
                        If Not (gPARAMS02.PagoVigencia = "NO") Then Exit Function


                        ' The window is the period's cut dates when TipoCorteAusentismo is "A",
                        ' and its pay dates otherwise. Because the innermost With is mPERIODO, the
                        ' dotted members here belong to the period.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mLAP01 = .FechaCorteInicial
                            mLAP02 = .FechaCorteFinal
                        Else
                            mLAP01 = .FechaInicial
                            mLAP02 = .FechaFinal
                        End If

                        ' A last movement that falls inside the window moves the window's start to
                        ' that movement, so earlier rows are not counted. For example, a window
                        ' from day 1 to day 15 with a movement on day 10 counts only days 10 to
                        ' 15.
                        If mTRABAJADOR.FechaUltimoMov >= mLAP01 And mTRABAJADOR.FechaUltimoMov <= mLAP02 Then
                            mLAP01 = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter matches the trimmed worker key, an inclusive date range with
                        ' both bounds formatted as dd/MM/yyyy, and record type F. Each matching
                        ' row counts as one day.
                        mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(mLAP01, "dd/MM/yyyy") & "' and " & _
                                  "fha194<='" & Format(mLAP02, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='F')"
                        mSelect = gdtFALTAS.Select(mFiltro)
                        mNumeroDeRegistros = mSelect.Length
                        ' For periods whose category starts with S, the count is capped at 7. For
                        ' example, 9 matching rows store 7.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mNumeroDeRegistros > 7 Then mNumeroDeRegistros = 7


                        ' Cap1 and Total both receive the count, so later formulas see the same
                        ' value whichever field they read.
                        mCONCEPTOS.Item("DIASF").Cap1 = mNumeroDeRegistros
                        mCONCEPTOS.Item("DIASF").Total = mNumeroDeRegistros

                    End With
                End With
            End With
        Catch ex As Exception
            ' A failure is only shown in a message box, and DIASF keeps the values it had before
            ' the method ran.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type PP rows in gdtAUSENTISMOSc into DPXP. Its window comes from the absence cut
    ''' setting.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cUp As CLS_APP
        Dim mBANDERA_CALCULO As Integer = 0
        Dim mLAP01 As DateTime
        Dim mLAP02 As DateTime
        Dim mNumeroDeRegistros As Integer = 0
        Dim mFiltro As String
        Dim mDiasFaltas As Integer = 0
        Dim mFalta As Long
        Dim mSelect() As Data.DataRow


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DPXP").Capturado = True Then mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1 : Exit Function

                        ' Unlike the other counters here, this method has no PagoVigencia check,
                        ' so the count runs whatever that setting holds. No cap is applied to the
                        ' result either.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mLAP01 = .FechaCorteInicial
                            mLAP02 = .FechaCorteFinal
                        Else
                            mLAP01 = .FechaInicial
                            mLAP02 = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= mLAP01 And mTRABAJADOR.FechaUltimoMov <= mLAP02 Then
                            mLAP01 = mTRABAJADOR.FechaUltimoMov
                        End If

                        mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(mLAP01, "dd/MM/yyyy") & "' and " & _
                                  "fha194<='" & Format(mLAP02, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='PP')"
                        mSelect = gdtAUSENTISMOSc.Select(mFiltro)
                        mNumeroDeRegistros = mSelect.Length

                        mCONCEPTOS.Item("DPXP").Cap1 = mNumeroDeRegistros
                        mCONCEPTOS.Item("DPXP").Total = mNumeroDeRegistros

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cUp As CLS_APP
        Dim mBANDERA_CALCULO As Integer = 0
        Dim mLAP01 As DateTime
        Dim mLAP02 As DateTime
        Dim mNumeroDeRegistros As Integer = 0
        Dim mFiltro As String
        Dim mDiasFaltas As Integer = 0
        Dim mFalta As Long
        Dim mSelect() As Data.DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1 : Exit Function

                        If Not (gPARAMS02.PagoVigencia = "NO") Then Exit Function

                        ' Incapacity counts choose their window from TipoCorteIncapacidades, not
                        ' from the absence cut setting.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mLAP01 = .FechaCorteInicial
                            mLAP02 = .FechaCorteFinal
                        Else
                            mLAP01 = .FechaInicial
                            mLAP02 = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= mLAP01 And mTRABAJADOR.FechaUltimoMov <= mLAP02 Then
                            mLAP01 = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' This table is filtered on its CLAVE_TRABAJADOR and FECHA columns instead
                        ' of cve146 and fha194. Otherwise the filter has the same inclusive
                        ' dd/MM/yyyy range.
                        mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(FECHA>='" & Format(mLAP01, "dd/MM/yyyy") & "' and " & _
                                  "FECHA<='" & Format(mLAP02, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='I') and (clasificacion = 'E')"
                        mSelect = gdtINCAPACIDADES.Select(mFiltro)
                        mNumeroDeRegistros = mSelect.Length
                        ' Two caps apply. The count is capped at 7 for categories starting with S.
                        ' It is capped at 15 for categories starting with Q when the worker's
                        ' CategoriaFactor is C and PagoConfianza is on. For example, 18 rows in
                        ' such a Q period store 15, while a worker whose factor is not C keeps 18.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mNumeroDeRegistros > 7 Then mNumeroDeRegistros = 7
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And (gPARAMS02.PagoConfianza = True And mNumeroDeRegistros > 15) Then mNumeroDeRegistros = 15

                        mCONCEPTOS.Item("DINCAP").Cap1 = mNumeroDeRegistros
                        mCONCEPTOS.Item("DINCAP").Total = mNumeroDeRegistros

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps and caps as DINCAP, counting classification M rows and storing the
    ''' result in DIASM.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cUp As CLS_APP
        Dim mBANDERA_CALCULO As Integer = 0
        Dim mLAP01 As DateTime
        Dim mLAP02 As DateTime
        Dim mNumeroDeRegistros As Integer = 0
        Dim mFiltro As String
        Dim mDiasFaltas As Integer = 0
        Dim mFalta As Long
        Dim mSelect() As Data.DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIASM").Capturado = True Then mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1 : Exit Function

                        If Not (gPARAMS02.PagoVigencia = "NO") Then Exit Function

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mLAP01 = .FechaCorteInicial
                            mLAP02 = .FechaCorteFinal
                        Else
                            mLAP01 = .FechaInicial
                            mLAP02 = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= mLAP01 And mTRABAJADOR.FechaUltimoMov <= mLAP02 Then
                            mLAP01 = mTRABAJADOR.FechaUltimoMov
                        End If

                        mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(FECHA>='" & Format(mLAP01, "dd/MM/yyyy") & "' and " & _
                                  "FECHA<='" & Format(mLAP02, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='I') and (clasificacion = 'M')"
                        mSelect = gdtINCAPACIDADES.Select(mFiltro)
                        mNumeroDeRegistros = mSelect.Length
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mNumeroDeRegistros > 7 Then mNumeroDeRegistros = 7
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And (gPARAMS02.PagoConfianza = True And mNumeroDeRegistros > 15) Then mNumeroDeRegistros = 15

                        mCONCEPTOS.Item("DIASM").Cap1 = mNumeroDeRegistros
                        mCONCEPTOS.Item("DIASM").Total = mNumeroDeRegistros

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps and caps as DINCAP, counting classification T rows and storing the
    ''' result in DIAST.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cUp As CLS_APP
        Dim mBANDERA_CALCULO As Integer = 0
        Dim mLAP01 As DateTime
        Dim mLAP02 As DateTime
        Dim mNumeroDeRegistros As Integer = 0
        Dim mFiltro As String
        Dim mDiasFaltas As Integer = 0
        Dim mFalta As Long
        Dim mSelect() As Data.DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIAST").Capturado = True Then mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1 : Exit Function

                        If Not (gPARAMS02.PagoVigencia = "NO") Then Exit Function

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mLAP01 = .FechaCorteInicial
                            mLAP02 = .FechaCorteFinal
                        Else
                            mLAP01 = .FechaInicial
                            mLAP02 = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= mLAP01 And mTRABAJADOR.FechaUltimoMov <= mLAP02 Then
                            mLAP01 = mTRABAJADOR.FechaUltimoMov
                        End If

                        mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(FECHA>='" & Format(mLAP01, "dd/MM/yyyy") & "' and " & _
                                  "FECHA<='" & Format(mLAP02, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='I') and (clasificacion = 'T')"
                        mSelect = gdtINCAPACIDADES.Select(mFiltro)
                        mNumeroDeRegistros = mSelect.Length
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mNumeroDeRegistros > 7 Then mNumeroDeRegistros = 7
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And (gPARAMS02.PagoConfianza = True And mNumeroDeRegistros > 15) Then mNumeroDeRegistros = 15

                        mCONCEPTOS.Item("DIAST").Cap1 = mNumeroDeRegistros
                        mCONCEPTOS.Item("DIAST").Total = mNumeroDeRegistros

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type O rows in gdtFALTAS into DIASO. It uses the same window, PagoVigencia gate and
    ''' S-category cap of 7 as DIASF.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mBANDERA_CALCULO As Integer = 0
        Dim mLAP01 As DateTime
        Dim mLAP02 As DateTime
        Dim mNumeroDeRegistros As Integer = 0
        Dim mFiltro As String
        Dim mSelect() As Data.DataRow


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIASO").Capturado = True Then mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1 : Exit Function

                        If Not (gPARAMS02.PagoVigencia = "NO") Then Exit Function

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mLAP01 = .FechaCorteInicial
                            mLAP02 = .FechaCorteFinal
                        Else
                            mLAP01 = .FechaInicial
                            mLAP02 = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= mLAP01 And mTRABAJADOR.FechaUltimoMov <= mLAP02 Then
                            mLAP01 = mTRABAJADOR.FechaUltimoMov
                        End If

                        mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(mLAP01, "dd/MM/yyyy") & "' and " & _
                                  "fha194<='" & Format(mLAP02, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='O')"
                        mSelect = gdtFALTAS.Select(mFiltro)
                        mNumeroDeRegistros = mSelect.Length
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mNumeroDeRegistros > 7 Then mNumeroDeRegistros = 7

                        mCONCEPTOS.Item("DIASO").Cap1 = mNumeroDeRegistros
                        mCONCEPTOS.Item("DIASO").Total = mNumeroDeRegistros

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type P rows in gdtFALTAS into DIASP, following the DIASF steps exactly, including the
    ''' cap of 7 for S categories.
    ''' </summary>
    Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mBANDERA_CALCULO As Integer = 0
        Dim mLAP01 As DateTime
        Dim mLAP02 As DateTime
        Dim mNumeroDeRegistros As Integer = 0
        Dim mFiltro As String
        Dim mSelect() As Data.DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIASP").Capturado = True Then mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1 : Exit Function

                        If Not (gPARAMS02.PagoVigencia = "NO") Then Exit Function

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mLAP01 = .FechaCorteInicial
                            mLAP02 = .FechaCorteFinal
                        Else
                            mLAP01 = .FechaInicial
                            mLAP02 = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= mLAP01 And mTRABAJADOR.FechaUltimoMov <= mLAP02 Then
                            mLAP01 = mTRABAJADOR.FechaUltimoMov
                        End If

                        mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(mLAP01, "dd/MM/yyyy") & "' and " & _
                                  "fha194<='" & Format(mLAP02, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='P')"
                        mSelect = gdtFALTAS.Select(mFiltro)
                        mNumeroDeRegistros = mSelect.Length
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mNumeroDeRegistros > 7 Then mNumeroDeRegistros = 7

                        mCONCEPTOS.Item("DIASP").Cap1 = mNumeroDeRegistros
                        mCONCEPTOS.Item("DIASP").Total = mNumeroDeRegistros

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type R rows in gdtFALTAS into DIASR. Here the cap depends on the worker's payroll
    ''' type rather than the period category.
    ''' </summary>
    Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cUp As CLS_APP
        Dim mBANDERA_CALCULO As Integer = 0
        Dim mLAP01 As DateTime
        Dim mLAP02 As DateTime
        Dim mNumeroDeRegistros As Integer = 0
        Dim mFiltro As String
        Dim mDiasRetardos As Integer = 0
        Dim mFalta As Long
        Dim mSelect() As Data.DataRow


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIASR").Capturado = True Then mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1 : Exit Function

                        If Not (gPARAMS02.PagoVigencia = "NO") Then Exit Function

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mLAP01 = .FechaCorteInicial
                            mLAP02 = .FechaCorteFinal
                        Else
                            mLAP01 = .FechaInicial
                            mLAP02 = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= mLAP01 And mTRABAJADOR.FechaUltimoMov <= mLAP02 Then
                            mLAP01 = mTRABAJADOR.FechaUltimoMov
                        End If

                        mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(fha194>='" & Format(mLAP01, "dd/MM/yyyy") & "' and " & _
                                  "fha194<='" & Format(mLAP02, "dd/MM/yyyy") & "') and " & _
                                  "(tipo ='R')"
                        mSelect = gdtFALTAS.Select(mFiltro)
                        mNumeroDeRegistros = mSelect.Length
                        ' When the worker's trimmed ClaveTipoNomina is "1", the count is capped at
                        ' 6. For example, 8 rows store 6. No category cap applies here.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNumeroDeRegistros > 6 Then mNumeroDeRegistros = 6

                        mCONCEPTOS.Item("DIASR").Cap1 = mNumeroDeRegistros
                        mCONCEPTOS.Item("DIASR").Total = mNumeroDeRegistros

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

End Class
