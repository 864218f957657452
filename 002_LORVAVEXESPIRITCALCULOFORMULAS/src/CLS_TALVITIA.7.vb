' Payroll concept formulas that each take a worker, a period and the concept collection, and
' publish their results only by writing `Total` (and sometimes `Cap1`) on concept items looked up
' by string code. Every formula first checks the item's `Capturado` flag; a captured item gets
' `Total = Cap1` and no calculation runs. The tax formulas for 51B and 51C use `CLS_IMPUESTOS` and
' read totals of other concepts (08A, 31, EX31, 31A, PGR3), so those must already be calculated
' when they run. The day-count formulas count rows in the global tables `gdtFALTAS`,
' `gdtAUSENTISMOSc` and `gdtINCAPACIDADES` for one worker, date window and type. Flags in
' `gPARAMS02` pick that window and decide whether counting happens at all.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_CONEXION
Imports LORVAVEX.ESPIRIT.MOD_PERIODOS


Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Concept 84 is capture-only: a captured amount is copied to Total, and an uncaptured item is
    ''' left exactly as it was.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and then swallowed, so the caller carries on
            ' with the concept in whatever state it reached.
            System.Windows.Forms.MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Capture-only like concept 84: the captured Cap1 becomes the Total of concept 85, otherwise
    ''' nothing is written.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only like concept 84: the captured Cap1 becomes the Total of concept 86, otherwise
    ''' nothing is written.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the tax on bonuses for concept 51B by the marginal method: a baseline tax on the
    ''' monthly salary, then, for each bonus concept whose Reglamento is 86, the tax on salary plus
    ''' the bonus's monthly share, minus that baseline. The difference over the monthly share gives
    ''' a rate, which is applied to the whole bonus. Tax from 08A goes to mUn, tax from 31 and 31A
    ''' is summed into mUm, and 51B receives their sum, floored at zero.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCCp As CLS_COLLECTION_CONCEPTOS
        Dim mSueldoMensual As Double, mBONO As Double, mh As Double
        Dim mSalarios As Double, mUs As Double, mUd As Double, mUt As Double
        Dim mUtr As Double, mISPP As Double, mUn As Double, mUm As Double

        ' mACG keeps the baseline tax for the whole call, while mACP is recalculated for each
        ' bonus, so the two objects must stay separate.
        Dim mACG As New CLS_IMPUESTOS
        Dim mACP As New CLS_IMPUESTOS
        Dim mISPTag As New CLS_IMPUESTOS
        Dim mDiasdelMes As Integer
        Try
            mCCp = mCONCEPTOS
            mDiasdelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The monthly salary always uses 30 days, whatever the length of the month, e.g. a
            ' daily salary of 300 gives 9000.
            mSueldoMensual = (mTRABAJADOR.SueldoDiario * 30)
            mUm = 0
            mUn = 0

            ' The baseline tax is calculated before the captured check, so it also runs when 51B
            ' ends up taking its captured value.
            mACG.CalculoReglamento113SinSubsEmp_(mSueldoMensual)

            ' A captured 51B overrides the whole calculation and leaves the function before any
            ' bonus is read.
            If (mCCp.Item("51B").Capturado) Then
                mCCp.Item("51B").Total = mCCp.Item("51B").Cap1
                Exit Function
            End If

            'PTU
            If (mCCp.Item("08A").Reglamento = 86) Then
                ' 08A is the only concept that feeds mUn, so mUn holds the tax on this single
                ' bonus.
                mBONO = mCCp.Item("08A").Total
                ' Spreads the bonus over a year and takes an average month of 30.4 days, e.g. a
                ' bonus of 3650 gives 3650/365*30.4 = 304.
                mh = (mBONO / 365) * 30.4
                mSalarios = mSueldoMensual + mh
                mACP.CalculoReglamento113SinSubsEmp_(mSalarios)
                ' Marginal tax caused by the monthly share of the bonus. With a salary of 9000 and
                ' mh = 304, this is ISPT(9304) minus ISPT(9000).
                mISPP = mACP.ISPT - mACG.ISPT
                ' mh is zero only when the bonus is zero, and this guard keeps the rate division
                ' from running on zero.
                If (mh <> 0) Then
                    mUtr = mISPP / mh
                    ' Applies the marginal rate to the full bonus, e.g. if ISPP were 60.8 on mh =
                    ' 304, the rate is 0.2 and mUn = 3650*0.2 = 730.
                    mUn = mBONO * mUtr
                Else
                    mUn = 0
                End If
            Else
                mUn = 0
            End If

            If (mCCp.Item("31").Reglamento = 86) Then
                ' Only the part of concept 31 above the EX31 total is used as the bonus here.
                mBONO = mCCp.Item("31").Total - mCCp.Item("EX31").Total
                mh = (mBONO / 365) * 30.4
                mSalarios = mSueldoMensual + mh
                ' Recalculating on the shared mACP replaces its ISPT, so each block reads only the
                ' tax for its own bonus.
                mACP.CalculoReglamento113SinSubsEmp_(mSalarios)
                mISPP = mACP.ISPT - mACG.ISPT
                If (mh <> 0) Then
                    mUtr = mISPP / mh
                    ' Uses += so that the tax from 31 and 31A accumulates in mUm, which starts at
                    ' 0.
                    mUm += mBONO * mUtr
                Else
                    mUm += 0
                End If
            Else
                mUm += 0
            End If

            If (mCCp.Item("31A").Reglamento = 86) Then
                ' The full 31A total is used as the bonus, with no subtraction, then treated
                ' exactly like 31.
                mBONO = mCCp.Item("31A").Total
                mh = (mBONO / 365) * 30.4
                mSalarios = mSueldoMensual + mh
                mACP.CalculoReglamento113SinSubsEmp_(mSalarios)
                mISPP = mACP.ISPT - mACG.ISPT
                If (mh <> 0) Then
                    mUtr = mISPP / mh
                    mUm += mBONO * mUtr
                Else
                    mUm += 0
                End If
            Else
                mUm += 0
            End If

            With mCCp

                ' The final tax is the 08A part plus the 31/31A part, e.g. 730 + 0 when only 08A
                ' is under Reglamento 86.
                .Item("51B").Total = mUm + mUn

                ' A negative bonus total can make the product negative; this floor keeps 51B at
                ' zero or above.
                If .Item("51B").Total < 0 Then
                    .Item("51B").Total = 0
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 51C as the PGR3 total times the effective tax rate of the worker's salary
    ''' for the actual days of the month. Unlike 51B, it uses CalculoReglamento113_ rather than the
    ''' SinSubsEmp variant, and an average rate rather than a marginal one.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mDiasMes As Integer, mSB As Double
        Dim mFB As Double = 0.0, mTx As Double, mIpl As Double
        Dim mIMP As New CLS_IMPUESTOS
        Try
            mCONCEPTO = mCONCEPTOS.Item("51C")
            ' A captured 51C is copied and returned before any tax work is done.
            If (mCONCEPTO.Capturado) Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
                Exit Function
            End If

            ' Uses the real length of the period's starting month (28 to 31 days) rather than
            ' 51B's fixed 30, e.g. a daily salary of 300 in a 31-day month gives mSB = 9300.
            mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSB = mTRABAJADOR.SueldoDiario * mDiasMes
            mIMP.CalculoReglamento113_(mSB)
            ' Effective rate as tax over base, e.g. an ISPT of 930 on 9300 gives 0.1. With a zero
            ' salary, this Double division does not throw but yields NaN or infinity.
            mFB = mIMP.ISPT / mSB

            mTx = mCONCEPTOS.Item("PGR3").Total
            ' The rate times PGR3, e.g. 5000 * 0.1 = 500, becomes the 51C total as is, with no
            ' floor.
            mIpl = mTx * mFB

            mCONCEPTO.Total = mIpl

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAGU is capture-only: its Total is set only from a captured Cap1, and the empty With blocks
    ''' do nothing.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DPTU is capture-only: its Total is set only from a captured Cap1, and the empty With blocks
    ''' do nothing.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    'Dias Faltas Injustificadas
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts unjustified absence days for DIASF as the number of gdtFALTAS rows of type F for
        ' this worker inside the cut window. The shared window rule picks the cut dates or the
        ' period dates, and starts at the worker's last movement date when that date falls inside
        ' the window. Each matching row counts as one day, so two rows on the same date count
        ' twice.
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim mIMP As Integer = 0
            With mCONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                    Exit Function
                Else

                    ' Counting runs only when PagoVigencia is exactly "NO"; any other value leaves
                    ' DIASF with whatever Cap1 and Total it already had.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mWhere As String
                        Dim mgdtFALTAS() As DataRow
                        Dim dfi As DateTime, dff As DateTime
                        ' Absence type "A" uses the period's cut dates, and any other value uses
                        ' the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dfi = mPERIODO.FechaCorteInicial
                            dff = mPERIODO.FechaCorteFinal
                        Else
                            dfi = mPERIODO.FechaInicial
                            dff = mPERIODO.FechaFinal
                        End If

                        ' Moves the window start to the last movement date only if it lies within
                        ' the window, e.g. a window of 1 to 15 with a movement on day 10 counts
                        ' days 10 to 15. A movement outside the window leaves the start unchanged.
                        If mTRABAJADOR.FechaUltimoMov >= dfi And mTRABAJADOR.FechaUltimoMov <= dff Then
                            dfi = mTRABAJADOR.FechaUltimoMov
                        End If


                        ' The filter matches the worker key, both window ends inclusive, and type
                        ' F. The dates are put into the expression as dd/MM/yyyy text.
                        mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dfi, "dd/MM/yyyy") & "' and fha194<='" & Format(dff, "dd/MM/yyyy") & "') and (tipo ='F')"
                        mgdtFALTAS = gdtFALTAS.Select(mWhere)
                        ' The row count is the number of days, and it is zero when nothing
                        ' matches.
                        mIMP = mgdtFALTAS.Length

                        ' Payroll type "1" caps the count at 6, e.g. 8 matching rows give 6. Other
                        ' payroll types are not capped.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mIMP > 6 Then
                            mIMP = 6
                        End If
                        ' Writes the count to Cap1 as well as Total, so both fields carry the
                        ' calculated value after this call.
                        .Item("DIASF").Cap1 = mIMP
                        .Item("DIASF").Total = mIMP
                    End If

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function
    'Dias Permiso Paternidad
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paternity leave days for DPXP as the number of gdtAUSENTISMOSc rows of type PP in
        ' the same kind of window. Unlike the other counts here, it has no PagoVigencia gate and
        ' no cap of 6.
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim mIMP As Integer = 0
            With mCONCEPTOS
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                    Exit Function
                Else

                    Dim mWhere As String
                    Dim mgdtAUSENTISMOSc() As DataRow
                    Dim dfi As DateTime, dff As DateTime
                    ' Paternity leave follows the absence cut setting, TipoCorteAusentismo, not
                    ' the disability one.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dfi = mPERIODO.FechaCorteInicial
                        dff = mPERIODO.FechaCorteFinal
                    Else
                        dfi = mPERIODO.FechaInicial
                        dff = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= dfi And mTRABAJADOR.FechaUltimoMov <= dff Then
                        dfi = mTRABAJADOR.FechaUltimoMov
                    End If


                    ' The filter matches the worker key, the inclusive window and type PP in the
                    ' absence table, whose column names match those of gdtFALTAS.
                    mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dfi, "dd/MM/yyyy") & "' and fha194<='" & Format(dff, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    mgdtAUSENTISMOSc = gdtAUSENTISMOSc.Select(mWhere)
                    mIMP = mgdtAUSENTISMOSc.Length


                    ' Both fields receive the uncapped count, which can be any number of rows.
                    .Item("DPXP").Cap1 = mIMP
                    .Item("DPXP").Total = mIMP

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    'Dias Incapacidad Enfermedad General
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim mIMP As Integer = 0
            With mCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Exit Function
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mWhere As String
                        Dim mgdtINCAPACIDADES() As DataRow
                        Dim dfi As DateTime, dff As DateTime
                        ' Disability counts use their own setting, TipoCorteIncapacidades, so
                        ' their window can differ from the absence window in the same run.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            dfi = mPERIODO.FechaCorteInicial
                            dff = mPERIODO.FechaCorteFinal
                        Else
                            dfi = mPERIODO.FechaInicial
                            dff = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dfi And mTRABAJADOR.FechaUltimoMov <= dff Then
                            dfi = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The disability table is filtered on the CLAVE_TRABAJADOR and FECHA
                        ' columns instead of cve146 and fha194, and classification E separates
                        ' these rows from maternity and work-risk rows.
                        mWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dfi, "dd/MM/yyyy") & "' and FECHA<='" & Format(dff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                        mgdtINCAPACIDADES = gdtINCAPACIDADES.Select(mWhere)
                        mIMP = mgdtINCAPACIDADES.Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mIMP > 6 Then
                            mIMP = 6
                        End If
                        ' The count is written to both Cap1 and Total, as for DIASF.
                        .Item("DINCAP").Cap1 = mIMP
                        .Item("DINCAP").Total = mIMP
                    End If

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    'Dias Incapacidad Maternidad
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same disability counting as DINCAP, but for classification M, written to DIASM.
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim mIMP As Integer = 0
            With mCONCEPTOS
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                    Exit Function
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mWhere As String
                        Dim mgdtINCAPACIDADES() As DataRow
                        Dim dfi As DateTime, dff As DateTime
                        ' Uses the disability cut setting, so this window matches the windows of
                        ' DINCAP and DIAST.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            dfi = mPERIODO.FechaCorteInicial
                            dff = mPERIODO.FechaCorteFinal
                        Else
                            dfi = mPERIODO.FechaInicial
                            dff = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dfi And mTRABAJADOR.FechaUltimoMov <= dff Then
                            dfi = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Only classification M is selected here, so a disability row is counted
                        ' by at most one of DINCAP, DIASM and DIAST.
                        mWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dfi, "dd/MM/yyyy") & "' and FECHA<='" & Format(dff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                        mgdtINCAPACIDADES = gdtINCAPACIDADES.Select(mWhere)
                        mIMP = mgdtINCAPACIDADES.Length

                        ' The same cap applies: at most 6 days for payroll type "1", e.g. 10 rows
                        ' give 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mIMP > 6 Then
                            mIMP = 6
                        End If
                        .Item("DIASM").Cap1 = mIMP
                        .Item("DIASM").Total = mIMP
                    End If

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    'Dias Incapacidad RT
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same disability counting as DINCAP, but for classification T, written to DIAST.
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim mIMP As Integer = 0
            With mCONCEPTOS
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                    Exit Function
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mWhere As String
                        Dim mgdtINCAPACIDADES() As DataRow
                        Dim dfi As DateTime, dff As DateTime
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            dfi = mPERIODO.FechaCorteInicial
                            dff = mPERIODO.FechaCorteFinal
                        Else
                            dfi = mPERIODO.FechaInicial
                            dff = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dfi And mTRABAJADOR.FechaUltimoMov <= dff Then
                            dfi = mTRABAJADOR.FechaUltimoMov
                        End If

                        mWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dfi, "dd/MM/yyyy") & "' and FECHA<='" & Format(dff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                        mgdtINCAPACIDADES = gdtINCAPACIDADES.Select(mWhere)
                        mIMP = mgdtINCAPACIDADES.Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mIMP > 6 Then
                            mIMP = 6
                        End If
                        ' Written to both fields; when PagoVigencia is not "NO", this line is
                        ' never reached and DIAST keeps its previous values.
                        .Item("DIAST").Cap1 = mIMP
                        .Item("DIAST").Total = mIMP
                    End If

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    'Dias Permiso Solidario
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts DIASO days from gdtFALTAS rows of type O, using the absence window, the
        ' PagoVigencia gate and the cap of 6 for payroll type "1", all as in DIASF.
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim mIMP As Integer = 0
            With mCONCEPTOS
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                    Exit Function
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mWhere As String
                        Dim mFALTAS() As DataRow
                        Dim dfi As DateTime, dff As DateTime
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dfi = mPERIODO.FechaCorteInicial
                            dff = mPERIODO.FechaCorteFinal
                        Else
                            dfi = mPERIODO.FechaInicial
                            dff = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dfi And mTRABAJADOR.FechaUltimoMov <= dff Then
                            dfi = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Only the type letter O separates these rows from the F, P, R and S rows
                        ' that the sibling counts take from the same table.
                        mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dfi, "dd/MM/yyyy") & "' and fha194<='" & Format(dff, "dd/MM/yyyy") & "') and (tipo ='O')"
                        mFALTAS = gdtFALTAS.Select(mWhere)
                        mIMP = mFALTAS.Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mIMP > 6 Then
                            mIMP = 6
                        End If
                        ' The count is written to both Cap1 and Total after the cap has been
                        ' applied.
                        .Item("DIASO").Cap1 = mIMP
                        .Item("DIASO").Total = mIMP
                    End If

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function
    'Dias Permiso Sin Sueldo
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts unpaid leave days for DIASP from gdtFALTAS rows of type P, with the same window,
        ' gate and cap as DIASF.
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim mIMP As Integer = 0
            With mCONCEPTOS
                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                    Exit Function
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mWhere As String
                        Dim mFALTAS() As DataRow
                        Dim dfi As DateTime, dff As DateTime
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dfi = mPERIODO.FechaCorteInicial
                            dff = mPERIODO.FechaCorteFinal
                        Else
                            dfi = mPERIODO.FechaInicial
                            dff = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dfi And mTRABAJADOR.FechaUltimoMov <= dff Then
                            dfi = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter matches the worker key, the inclusive window and type P.
                        mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dfi, "dd/MM/yyyy") & "' and fha194<='" & Format(dff, "dd/MM/yyyy") & "') and (tipo ='P')"
                        mFALTAS = gdtFALTAS.Select(mWhere)
                        mIMP = mFALTAS.Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mIMP > 6 Then
                            mIMP = 6
                        End If
                        ' The count is written to both Cap1 and Total after the cap has been
                        ' applied.
                        .Item("DIASP").Cap1 = mIMP
                        .Item("DIASP").Total = mIMP
                    End If

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    'Dias Retardo
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts late-arrival days for DIASR from gdtFALTAS rows of type R, with the same window,
        ' gate and cap as DIASF.
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim mIMP As Integer = 0
            With mCONCEPTOS
                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                    Exit Function
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mWhere As String
                        Dim mFALTAS() As DataRow
                        Dim dfi As DateTime, dff As DateTime
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dfi = mPERIODO.FechaCorteInicial
                            dff = mPERIODO.FechaCorteFinal
                        Else
                            dfi = mPERIODO.FechaInicial
                            dff = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dfi And mTRABAJADOR.FechaUltimoMov <= dff Then
                            dfi = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Each row of type R in the window counts as one late day, and rows on the
                        ' same date are counted separately.
                        mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dfi, "dd/MM/yyyy") & "' and fha194<='" & Format(dff, "dd/MM/yyyy") & "') and (tipo ='R')"
                        mFALTAS = gdtFALTAS.Select(mWhere)
                        mIMP = mFALTAS.Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mIMP > 6 Then
                            mIMP = 6
                        End If
                        ' The count is written to both Cap1 and Total after the cap has been
                        ' applied.
                        .Item("DIASR").Cap1 = mIMP
                        .Item("DIASR").Total = mIMP
                    End If

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function
    'Dias Suspendido
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts suspension days for DIASS from gdtFALTAS rows of type S, with the same window,
        ' gate and cap as DIASF.
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With
            Dim mIMP As Integer = 0
            With mCONCEPTOS
                If .Item("DIASS").Capturado Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                    Exit Function
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mWhere As String
                        Dim mFALTAS() As DataRow
                        Dim dfi As DateTime, dff As DateTime
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dfi = mPERIODO.FechaCorteInicial
                            dff = mPERIODO.FechaCorteFinal
                        Else
                            dfi = mPERIODO.FechaInicial
                            dff = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dfi And mTRABAJADOR.FechaUltimoMov <= dff Then
                            dfi = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter matches the worker key, the inclusive window and type S.
                        mWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dfi, "dd/MM/yyyy") & "' and fha194<='" & Format(dff, "dd/MM/yyyy") & "') and (tipo ='S')"
                        mFALTAS = gdtFALTAS.Select(mWhere)
                        mIMP = mFALTAS.Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mIMP > 6 Then
                            mIMP = 6
                        End If
                        ' The count is written to both Cap1 and Total after the cap has been
                        ' applied.
                        .Item("DIASS").Cap1 = mIMP
                        .Item("DIASS").Total = mIMP
                    End If

                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

End Class
