' Computes payroll deduction concepts for one worker in one period by writing the Total, and
' sometimes the Saldo, of entries in the shared concept collection, keyed by concept code. Most
' methods follow one pattern: values captured by hand in Cap1, Cap2 or Cap3 take precedence over
' any formula. Several rules read other concepts' totals (45, 42, PERC, 51, 51A, 52, DVIG, DPEND),
' so those concepts must already be computed when these run. Inputs come from the worker and
' period objects, the gPARAMS02 parameters and the global tables gdtFALTAS, gdtINCAPACIDADES and
' gdtDESCUENTOsINFONAVIT. The functions return no value, and each one catches its own exceptions
' and shows them in a message box, so a failed concept leaves its Total as far as it got and the
' run goes on.
#Region "IMPORTS"
Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.I_FORMULARIO
#End Region
Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO

#Region "CONCEPTOS"

    ''' <summary>
    ''' Pantry vouchers mirror concept 45. A nonzero captured Cap1 overrides both 53 and 45, so 45
    ''' changes too. A captured Cap1 of 0 leaves both totals untouched. Otherwise 53 copies 45's
    ''' total, which must already be calculated.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    If Not .Item("53").Cap1 = 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_53_VALES_DESPENSA_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund: with no capture, 54 and 54A both copy concept 42's total. Each Saldo then adds
    ''' the annual accumulation from mANUALES. For example, an AcumuladoAnual of 1200 plus a Total
    ''' of 100 gives a Saldo of 1300. The captured branch sets only the totals and leaves Saldo as
    ''' it was.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado = True Then
                    If Not .Item("54").Cap1 = 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' The presence of annual data is checked only through key 54; the 54A line
                    ' assumes its annual entry exists whenever 54's does.
                    If Not mANUALES("54") Is Nothing Then
                        .Item("54").Saldo = mANUALES("54").AcumuladoAnual + .Item("54").Total
                        .Item("54A").Saldo = mANUALES("54A").AcumuladoAnual + .Item("54A").Total
                    Else
                        .Item("54").Saldo = .Item("54").Total
                        .Item("54A").Saldo = .Item("54A").Total
                    End If
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_54_FONDO_AHORRO_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Child support: a captured Cap1 is used as is, even when it is 0. Otherwise the amount comes
    ''' from CLS_CONCEPTO.CalculaPensionAlimenticia, using the totals of PERC, 51, 51A and 52, so
    ''' those must be calculated first.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado = True Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' The worker's kardex is loaded before the calculation, which reads
                            ' the worker's company and worker keys.
                            mTRABAJADOR.LoadKardexBasico()
                            ' The five trailing zeros fill the remaining numeric parameters of the
                            ' calculation with zero.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS("PERC").Total, mCONCEPTOS("51").Total, mCONCEPTOS("51A").Total, mCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
                        End If
                    End With
                End With
            End With
        Catch err As Exception : MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets concept 56 to zero unconditionally; the real credit amount is computed by
    ''' d_56_CreditoInfonavitAjuste.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("56")
                .Total = (0)
            End With
        Catch err As Exception : MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing credit discount for the period. A capture takes the first nonzero of Cap1, Cap2 and
    ''' Cap3, or 0 if all are zero. Without a capture, the credit type decides the formula, based on
    ''' SueldoIntegrado, a fixed monthly amount, or multiples of the minimum wage, each scaled by
    ''' the days charged in this period.
    ''' </summary>
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dv, fv, DiasParcialidad, DiasProporcionales As Double
        Dim rFALTASy As DataRow()
        Dim tRange As DataRow()
        Dim PorcCredito As Double = 0
        Try
            With mPERIODO
                dv = Now.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                With mCONCEPTOS.Item("56")

                    If .Capturado = True Then
                        If Not .Cap1 = 0 Then
                            .Total = .Cap1
                        ElseIf Not .Cap2 = 0 Then
                            .Total = .Cap2
                        ElseIf Not .Cap3 = 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' A movement type of 1 zeroes the concept. Any other type computes it only
                        ' when AplicaInfonavit is set; otherwise Total keeps its previous value.
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                            If mTRABAJADOR.AplicaInfonavit Then
                                ' Proportional mode starts from the worker's own day count. The
                                ' filters select absence rows of types F, O, P, R and S and
                                ' incapacity rows of types I, M and T, dated from the credit start
                                ' to the period end. The date literals are formatted dd/MM/yyyy to
                                ' match the table filters.
                                If mTRABAJADOR.InfonavitProporcional = True Then
                                    DiasParcialidad = mTRABAJADOR.DiasCalculoInfonavit
                                    Dim fl As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    rFALTASy = gdtFALTAS.Select(fl)
                                    Dim faltas As Integer = 0
                                    Dim fi As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    rFALTASy = gdtINCAPACIDADES.Select(fi)
                                    Dim incapacidades As Integer = 0
                                    DiasParcialidad -= (faltas + incapacidades)
                                    ' Clamps the day count so that subtracting absences can never
                                    ' produce a negative discount.
                                    If DiasParcialidad <= 0 Then
                                        DiasParcialidad = 0
                                    End If
                                Else
                                    ' Non-proportional mode uses a fixed 7 days for weekly payroll
                                    ' and 15 for biweekly; any other category uses the period's
                                    ' own day count.
                                    If mPERIODO.Categoria = "SEMANAL" Then
                                        DiasParcialidad = 7
                                    ElseIf mPERIODO.Categoria = "QUINCENAL" Then
                                        DiasParcialidad = 15
                                    Else
                                        DiasParcialidad = mPERIODO.Dias
                                    End If
                                End If
                                ' Credit types 1 and 4 are percentages of integrated salary. For
                                ' example, 20 percent of a SueldoIntegrado of 300 over 15 days
                                ' gives 20 * (300 * 15) / 100 = 900.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then '%
                                    ' Credits granted on or before the cutoff date in the code get
                                    ' their percentage from the discount table, based on salary
                                    ' measured in minimum wages. Later credits use ValorCredito
                                    ' directly as the percentage.
                                    If DateTime.Compare(mTRABAJADOR.FechaOtorgamiento, "30/1/1998") <= 0 Then
                                        Dim smm As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        Dim vsm As Double = mTRABAJADOR.SueldoIntegrado / smm
                                        ' Picks the table row whose Rango_inferior..Rango_superior
                                        ' band contains the salary-to-minimum-wage ratio. If no
                                        ' row matches, PorcCredito stays 0 and the discount comes
                                        ' out as 0.
                                        tRange = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & vsm & " AND Rango_superior >= " & vsm)
                                        If tRange.Length > 0 Then
                                            ' Only the credit values 20, 25 and 30 map to table
                                            ' columns; any other value is taken literally as the
                                            ' percentage.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                PorcCredito = tRange(0).Item("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                PorcCredito = tRange(0).Item("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                PorcCredito = tRange(0).Item("30%")
                                            Else
                                                PorcCredito = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        PorcCredito = mTRABAJADOR.ValorCredito
                                    End If
                                    .Total = (PorcCredito * (mTRABAJADOR.SueldoIntegrado * DiasParcialidad) / 100)
                                    fv = ((mTRABAJADOR.SueldoIntegrado * dv) * (PorcCredito / 100))
                                ElseIf mTRABAJADOR.TipoCredito = 2 Then 'veces
                                    .Total = ((mTRABAJADOR.ValorCredito / 30) * DiasParcialidad)
                                    fv = mTRABAJADOR.ValorCredito
                                    fv = (fv / 30) * dv
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then 'veces smdf
                                    Dim smdf As Double = gPARAMS02.SalarioMinimoDf
                                    .Total = (((smdf * mTRABAJADOR.ValorCredito) / 30) * DiasParcialidad)
                                    fv = (smdf * mTRABAJADOR.ValorCredito)
                                    fv = (fv / 30) * dv
                                End If
                            End If
                        Else
                            .Total = (0)
                        End If
                    End If
                End With
            End With
        Catch err As Exception : MessageBox.Show("d_56_CreditoInfonavitAjuste : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero capture among Cap1, Cap2 and Cap3, whether or not the concept is
    ''' flagged as captured. For example, Cap1 = 0 and Cap2 = 250 gives 250. If all three are zero,
    ''' Total keeps its previous value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("56A").Cap1 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf Not .Item("56A").Cap2 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf Not .Item("56A").Cap3 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only when captured, and then copies Cap1 even if it is 0; otherwise Total is left as
    ''' it was.
    ''' </summary>
    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado = True Then .Item("56B").Total = .Item("56B").Cap1
            End With
        Catch err As Exception : MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 56B: a captured concept takes Cap1, including 0, and an uncaptured one is
    ''' untouched.
    ''' </summary>
    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56C").Capturado = True Then .Item("56C").Total = .Item("56C").Cap1
            End With
        Catch err As Exception : MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 wins when it is nonzero or when the concept is flagged as captured. A captured Cap1 of
    ''' 0 therefore gives 0 and skips Cap2 and Cap3. Otherwise the first nonzero of Cap2 and Cap3
    ''' applies, and all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("57").Cap1 = 0 Or .Item("57").Capturado = True Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf Not .Item("57").Cap2 = 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf Not .Item("57").Cap3 = 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_57_FONACOT_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues: a capture gives Cap1 or 0. Without a capture, only workers of type SA or SB get
    ''' the flat CuotaSindicalMonto; other types keep their previous Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado = True Then
                    If Not .Item("58").Cap1 = 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    'correccion a la formula
                    'Tipo trabajdor esta en camio de SA pero debe ser SB 
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then _
                       .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union enrollment fee, charged once when a worker of type SA or SB has an "A" last movement.
    ''' A capture gives Cap1 or 0.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado = True Then
                    If Not .Item("58A").Cap1 = 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' And binds tighter than Or, so the last group means "movement date within the
                    ' period" or "pending days (DPEND) greater than 0". AndAlso prevents ToUpper
                    ' from running when UltimoMovimiento is Nothing.
                    If (Not mTRABAJADOR.UltimoMovimiento Is Nothing AndAlso (mTRABAJADOR.UltimoMovimiento.ToUpper = "A")) And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial) >= 0 And DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) <= 0 Or .Item("DPEND").Total > 0) Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Meal discount, applied only when the comedor discount is enabled and the daily salary
    ''' exceeds 2.4 minimum wages. It charges 20 percent of the minimum wage for each current and
    ''' pending day.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim f As Integer
        Dim SueldoDiarioTopeF, smdf As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        smdf = gPARAMS02.SalarioMinimoDf
                        ' The cap is 2 * 1.2 minimum wages. For example, a minimum wage of 100
                        ' gives a cap of 240.
                        SueldoDiarioTopeF = smdf * 2 * 1.2
                        If mCONCEPTOS.Item("59").Capturado = True Then
                            If Not mCONCEPTOS.Item("59").Cap1 = 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            If mTRABAJADOR.SueldoDiario > SueldoDiarioTopeF AndAlso gPARAMS02.DescuentoComedor = True Then
                                ' f is an Integer, so the sum of the DVIG and DPEND day totals is
                                ' rounded to a whole number. For example, 14 + 1 = 15 days at a
                                ' minimum wage of 100 gives 100 * 0.2 * 15 = 300. When the
                                ' conditions fail, Total is left unchanged.
                                f = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total
                                mCONCEPTOS.Item("59").Total = smdf * 0.2 * f
                            End If
                        End If
                    End With
                End With
            End With
        Catch err As Exception : MessageBox.Show("d_59_ALIMENTOS_() : " & err.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3, ignoring the captured flag; if all are zero,
    ''' Total is not modified.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("60A").Cap1 = 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf Not .Item("60A").Cap2 = 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf Not .Item("60A").Cap3 = 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1, Cap2 and Cap3 for concept 60B; all zeros keep the prior
    ''' Total.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("60B").Cap1 = 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf Not .Item("60B").Cap2 = 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf Not .Item("60B").Cap3 = 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance: the first nonzero of Cap1, Cap2 and Cap3 becomes the Total; if none is
    ''' nonzero, Total is not modified.
    ''' </summary>
    Public Overloads Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Grupo As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If Not .Item("61").Cap1 = 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf Not .Item("61").Cap2 = 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf Not .Item("61").Cap3 = 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    End If
                End With
            End With
        Catch err As Exception : MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund loan repayment: Total is Cap1 when it is nonzero and 0 otherwise, regardless of
    ''' the captured flag, so any earlier value is always overwritten.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim fv As Double
        Try
            With mCONCEPTOS
                If Not .Item("62").Cap1 = 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when captured, setting Cap1 or 0. An uncaptured concept keeps whatever Total it
    ''' already had.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado = True Then
                    If Not .Item("64A").Cap1 = 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing deduction: a capture gives Cap1 or 0. Otherwise, any worker with a non-blank
    ''' Referencia pays 20 percent of the minimum wage per period day.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SueldoDiarioTopeF As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("65").Capturado = True Then
                            If Not mCONCEPTOS.Item("65").Cap1 = 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            SueldoDiarioTopeF = gPARAMS02.SalarioMinimoDf
                            If Not mTRABAJADOR.Referencia.Trim = "" Then
                                ' .Dias binds to the innermost With, which is mPERIODO. For
                                ' example, a minimum wage of 100 over 15 days gives 100 * 0.2 * 15
                                ' = 300.
                                mCONCEPTOS.Item("65").Total = (SueldoDiarioTopeF * 0.2) * .Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch err As Exception : MessageBox.Show("d_65_HABITACION_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employee receivables: when captured, Total becomes Cap1 or 0; otherwise it is left
    ''' unchanged.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    If Not .Item("65A").Cap1 = 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Badges: the first nonzero of Cap1, Cap2 and Cap3 sets the Total; all zeros leave it
    ''' unchanged.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("65B").Cap1 = 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf Not .Item("65B").Cap2 = 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf Not .Item("65B").Cap3 = 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_65B_GAFETES_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a day count valued at the daily salary, while Cap2 and Cap3 are used as ready-made
    ''' amounts.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If Not mCONCEPTOS.Item("65C").Cap1 = 0 Then
                        ' .SueldoDiario binds to mTRABAJADOR, the innermost With. For example, 3
                        ' days at 400 gives 1200.
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario
                    ElseIf Not mCONCEPTOS.Item("65C").Cap2 = 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap2
                    ElseIf Not mCONCEPTOS.Item("65C").Cap3 = 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap3
                    End If
                End With
            End With
        Catch err As Exception : MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' English classes: the first nonzero of Cap1, Cap2 and Cap3 sets the Total; if all are zero,
    ''' the prior value stays.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("65D").Cap1 = 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf Not .Item("65D").Cap2 = 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf Not .Item("65D").Cap3 = 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch err As Exception : MessageBox.Show("d_65D_CLASES_INGLES_() : " & err.Message)
        End Try
    End Function
#End Region

End Class
