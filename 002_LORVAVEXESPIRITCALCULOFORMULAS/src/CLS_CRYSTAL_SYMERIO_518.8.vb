' Computes the payroll deduction concepts. Each method writes the Total, and sometimes Exento and
' Gravado, of entries in the shared mCONCEPTOS collection, which is keyed by concept-code strings.
' The common rule is this: when an entry is Capturado, its Total comes from a captured field,
' usually Cap1. Otherwise the Total is derived from other concepts' totals, from gPARAMS02
' settings, or from the global tables gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT.
' Several methods read totals that other methods write (45, 42, 53, 51…, PERC, DNOM…, 40, 41), so
' the caller must run those first. Each method catches its own exceptions and shows them in a
' message box instead of passing them on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

    ''' <summary>
    ''' _52A_IMSS_CESENTIA_VEJEZ_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When the entry is captured, Total takes Cap1. When it is not, Total keeps
                ' whatever value it had before this call and is not derived from anything.
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                ' Exento and Gravado are zeroed in both cases, so this concept never carries an
                ' exempt or taxed split, even when a value was captured.
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            ' The exception is shown with the method name as a prefix and then swallowed, so the
            ' caller sees no failure. Any assignment made before the failing line stays in place.
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _52D_DEVOLUCION_IMSS_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Follows the same captured-or-keep rule as 52A, and also zeroes Exento and
                ' Gravado on every call.
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _53_VALES_DESPENSA_() : Deduccion de vales de despensa.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is written to both 53 and 45, so 45's own total is
                ' overwritten. Anything computed from 45 earlier in the run will not see the new
                ' value.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    ' When not captured, 53 mirrors 45's total, so 45 must already be calculated.
                    ' If 45 is 0, 53 becomes 0.
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _53A_CUOTA_SINDICAL_EXTRAORD_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Captured Cap1 replaces Total. Exento and Gravado are cleared either way, as in
                ' 52A.
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _53B_CUOTA_SINDICAL_DEFUNCION_() : OBSOLETO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The only effect is copying a captured Cap1. An uncaptured entry keeps its
                ' previous Total.
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _53C_SEGURO_DEFUNCION_() : OBSOLETO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-only rule: without a capture, nothing in the collection changes.
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _53D_VALES_DESPENSA_(): Deduccion de vales de despensa.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Depends on d_53_VALES_DESPENSA_ having already set 53's total, because the
                ' uncaptured branch reads it.
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' Derived as one thousandth of concept 53. For example, a 53 total of 1500
                    ' gives 1500 × 0.001 = 1.5.
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _54_FONDO_AHORRO_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry whose Cap1 is 0 is skipped entirely, so 54 and 54A keep their
                ' earlier totals rather than being set to 0.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        ' 54A always receives the same amount as 54, so the two totals stay equal
                        ' on every path that writes them.
                        .Item("54A").Total = .Item("54").Cap1 'Se crea el 16-01-2018 a petición del área de Fondo de Ahorro para ver el descuento en el trabajador
                    End If
                Else
                    ' When not captured, both 54 and 54A copy concept 42's total, which must be
                    ' computed beforehand.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total 'Se crea el 16-01-2018 a petición del área de Fondo de Ahorro para ver el descuento en el trabajador
                    ' For payroll type 6, both totals are forced to 0 after the copy from 42. For
                    ' example, a 42 total of 800 still ends as 0.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0 'Se crea el 16-01-2018 a petición del área de Fondo de Ahorro para ver el descuento en el trabajador
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _54D_ANTICIPO_FONDO_AHORRO_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _55_PENSION_ALIMENTICIA_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' The With blocks do not shorten any reference here; every member is fully
                        ' qualified.
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' Sums the 51, 51B and 51C totals into a single amount that is passed
                            ' to the shared calculation alongside PERC, 51A, 52 and NOGR.
                            Dim mpercep_55 As Double = (mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total)
                            ' The worker's basic record is loaded right before
                            ' CalculaPensionAlimenticia receives the worker's keys, so keep this
                            ' call ahead of it if the code is reordered.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Six arguments are passed as literal zeros. The result replaces the
                            ' concept total directly, with no rounding or capping applied here.
                            mCONCEPTOS.Item("55").Total = LORVAVEX.ESPIRIT.CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, mpercep_55, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _56_CreditoInfonavit()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try and starting at 0, so the percentage path yields a Total of 0
        ' whenever the discount table has no matching row.
        Dim mFonaCuota As Double = 0
        Try

            With mPERIODO
                With mANUALES
                    With mTRABAJADOR
                        ' A CategoriaFactor of "C" uses a fixed 30-day month. Any other category
                        ' uses the calendar length of the period's start month; for example, a
                        ' leap-year February gives 29.
                        Dim mDiasMes As Double = IIf(.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                        Dim mFaltasInfonavit As Integer
                        Dim mDias As Double
                        Dim mDiasCalculo As Double
                        Dim mSQL As String
                        Dim mHISFaltas As Integer = 0

                        ' mHISFaltas becomes 1 only when all of these hold: the start month has 31
                        ' days, the period category begins with "Q" or "M", the period closes the
                        ' month, CategoriaFactor equals "C", and PagoConfianza is on. That extra
                        ' day is added only in the non-proportional day count.
                        If Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And .CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                            mHISFaltas = 1
                        End If

                        With mCONCEPTOS.Item("56")
                            ' A captured entry takes the first non-zero of Cap1, Cap2 and Cap3.
                            ' When all three are 0, it takes 0, which overrides any earlier value.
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
                                ' A Tipo_mov_infonavit of 1 skips the calculation, and the else
                                ' branch further down sets the Total to 0.
                                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then ' Se excluye a los trabajadores dado de baja no se les calcula el infonavit
                                    ' Only credit types 1 to 4 are calculated. Any other type
                                    ' leaves the Total as it was before this call.
                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                        ' In proportional mode, the day count starts from
                                        ' DiasCalculoInfonavit and subtracts absence rows dated
                                        ' from the credit start through the period end. Each
                                        ' matching row counts as one day.
                                        If mTRABAJADOR.InfonavitProporcional Then
                                            ' Contar los dias faltados por el trabajador. 
                                            ' Faltas sin goce , siniestro, incapacidad del patron , suspencion temporal IMSS
                                            mDiasCalculo = mTRABAJADOR.DiasCalculoInfonavit
                                            ' The filter is a DataTable.Select expression. Single
                                            ' quotes in the worker key are doubled so the string
                                            ' literal stays valid, and both dates are formatted as
                                            ' dd/MM/yyyy.
                                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format$(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                            ' gdtFALTAS rows with type F, O, P, R or S are
                                            ' counted.
                                            Dim mDt() As DataRow = gdtFALTAS.Select(mSQL)
                                            mFaltasInfonavit = mDt.Length

                                            mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format$(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format$(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                            ' gdtINCAPACIDADES rows with type I, M or T are added
                                            ' to the same count.
                                            mDt = gdtINCAPACIDADES.Select(mSQL)
                                            mFaltasInfonavit = mFaltasInfonavit + mDt.Length

                                            ' Negative results are clamped to 0. For example, 30
                                            ' days minus 2 absences and 3 incapacities gives 25,
                                            ' and 30 minus 35 gives 0.
                                            mDiasCalculo = mDiasCalculo - mFaltasInfonavit
                                            If mDiasCalculo <= 0 Then mDiasCalculo = 0
                                        Else
                                            ' In non-proportional mode, the days come from the
                                            ' DNOM, DVAC, DIASC, DPEND and SEPD totals, so those
                                            ' concepts must already be computed. mHISFaltas then
                                            ' adds 0 or 1.
                                            mDiasCalculo = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                                            'BUG_03740 700010 Se agregan los días de septimo cuando el parámetro esta activo, mHISFaltas = 1 cuando parámetro activo.
                                            mDiasCalculo = mDiasCalculo + mHISFaltas
                                        End If

                                        ' Types 1 and 4 treat mFonaCuota as a percentage of the
                                        ' integrated daily salary.
                                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then ' Porcentaje
                                            ' Verificar si se otorgo antes del 30/1/1998 para aplicar reduccion de infonavit.
                                            If Not mTRABAJADOR.FechaOtorgamiento > "30/1/1998" Then
                                                ' AplicaUma set to "SI" selects the UMA daily value;
                                                ' any other value selects the minimum wage.
                                                Dim mSalarioMinimo As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                Dim mVsmTrabajador As Double
                                                ' The salary is expressed as a multiple of the
                                                ' chosen base. For example, 500 / 100 = 5.
                                                mVsmTrabajador = mTRABAJADOR.SueldoIntegrado / mSalarioMinimo

                                                Dim mdatos As DataRow()
                                                ' Selects the table row where Rango_inferior < ratio
                                                ' <= Rango_superior. If several rows match, the
                                                ' first one is used.
                                                mdatos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mVsmTrabajador & " AND Rango_superior >= " & mVsmTrabajador)
                                                If mdatos.Length > 0 Then
                                                    ' A ValorCredito of 20, 25 or 30 picks the matching
                                                    ' column. Any other value is used directly as the
                                                    ' percentage. With no matching row, mFonaCuota stays
                                                    ' 0.
                                                    If mTRABAJADOR.ValorCredito = 20 Then
                                                        mFonaCuota = mdatos(0).Item("20%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                        mFonaCuota = mdatos(0).Item("25%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                        mFonaCuota = mdatos(0).Item("30%")
                                                    Else
                                                        mFonaCuota = mTRABAJADOR.ValorCredito
                                                    End If
                                                End If
                                            Else
                                                mFonaCuota = mTRABAJADOR.ValorCredito
                                            End If

                                            ' The Total is percentage × daily salary × days / 100.
                                            ' For example, 20 × 500 × 15 / 100 = 1500.
                                            .Total = mFonaCuota * (mTRABAJADOR.SueldoIntegrado * mDiasCalculo) / 100
                                            mDias = mTRABAJADOR.SueldoIntegrado * mDiasMes * (mFonaCuota / 100) ' -- REFERENCIA PARA EL REPORTE DE EXCESO.

                                        ElseIf mTRABAJADOR.TipoCredito = 2 Then ' cuota fija
                                            ' For a fixed quota, ValorCredito is a monthly amount
                                            ' prorated by days. For example, 900 / 30 × 15 = 450.
                                            .Total = mTRABAJADOR.ValorCredito / mDiasMes * mDiasCalculo
                                            mDias = mTRABAJADOR.ValorCredito
                                            mDias = mDias / 30 * mDiasMes
                                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                            ' A positive FactorSubcidio replaces the UMA or
                                            ' minimum-wage base in the type-3 formula.
                                            If gPARAMS02.FactorSubcidio > 0 Then
                                                Dim factorsubsidio As Object
                                                factorsubsidio = gPARAMS02.FactorSubcidio
                                                ' The formula is base × ValorCredito × 2 spread over
                                                ' Dias_Bim and multiplied by the payable days. For
                                                ' example, 100 × 15 × 2 / 60 × 15 = 750.
                                                .Total = ((factorsubsidio * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * mDiasCalculo
                                                mDias = factorsubsidio * mTRABAJADOR.ValorCredito
                                                mDias = mDias / 30 * mDiasMes
                                            Else
                                                Dim mSalarioMinimoCiudad As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                ' Same formula as above, with the UMA or minimum
                                                ' wage as the base, chosen by AplicaUma.
                                                .Total = mSalarioMinimoCiudad * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * mDiasCalculo
                                                mDias = mSalarioMinimoCiudad * mTRABAJADOR.ValorCredito
                                                mDias = mDias / 30 * mDiasMes
                                            End If
                                        End If

                                    End If
                                Else
                                    ' Covers only the Tipo_mov_infonavit = 1 case; other skipped
                                    ' credit types are not reset.
                                    .Total = 0
                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _56B_REEMBOLSO_INFONAVIT_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the Total; without a capture, the value is left
                ' untouched.
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _56A_AJUSTE_INFONAVIT_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capturado is not checked. The first non-zero of Cap1, Cap2 and Cap3 wins, and
                ' when all are 0 the Total is left unchanged rather than set to 0.
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_56C_ComplementoInfonavit()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Uses the same first-non-zero selection as 56A, with the same behaviour when
                ' every captured field is 0.
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _58_CUOTA_SINDICAL_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES

                            ' Parametros uma/sm
                            Dim mSalarioMinimo As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' A captured Cap1 always wins. Without a capture, only a
                            ' CategoriaFactor of "S" gets the fixed CuotaSindicalMonto; other
                            ' workers keep their prior Total.
                            If mCONCEPTOS.Item("58").Capturado Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            Else
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _58A_SEGURO_VIDA_CROC_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Applies only to company keys "009" or "012" with a CategoriaFactor
                            ' of "S". Every other worker's 58A is left unchanged.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    'SI EL TRABAJADOR ES SINDICALIZADO Y PERTENECE A LA SUC3 (CROC)
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' At month end, the charge tops the monthly accumulation
                                        ' up to 69. For example, with 34.5 already accumulated it
                                        ' charges 34.5, and with 60 accumulated it charges 9. In
                                        ' any other case, including an accumulation at or above
                                        ' 69, it charges 34.5.
                                        If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58A").Total = 34.5
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _58B_OTROS_DESCUENTOS_SINDICAL_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Uses the same company and category gate as 58A.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    'SI EL TRABAJADOR ES SINDICALIZADO Y PERTENECE A LA SUC3 (CROC)
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        ' At month end, the charge tops the monthly accumulation
                                        ' up to 5. For example, with 2.5 already accumulated it
                                        ' charges 2.5, and with 4 accumulated it charges 1.
                                        ' Otherwise it charges 2.5.
                                        If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58B").Total = 2.5
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' _59_COMEDOREMPLEADOS_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mSalarioMinimoCiudad As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mMax As Double = mSalarioMinimoCiudad * 2 * 1.2
                        ' The Total is reset first, so every path that assigns nothing leaves it
                        ' at 0 instead of a previous value.
                        mCONCEPTOS.Item("59").Total = 0

                        If mCONCEPTOS.Item("59").Capturado Then
                            ' A non-zero Cap1 is taken as the amount. Otherwise Cap2 is treated as
                            ' a number of days.
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                                ' The amount is days × gPARAMS02.Alimentos. For example, 10 × 35 =
                                ' 350.
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos '26.02.2008 en el campo cap2 se pone directamente el numero de dias
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' Without a capture, only a CategoriaFactor of "C" with worker type
                            ' CEM, CJG, CAL or SAJ is charged. The charge equals the 40 and 41
                            ' totals, which must already be calculated.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ" Then
                                    mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                                End If
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' _60A_SEGURO_VIDA_()
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Seguro de ahorro sindical / no se usa en el periodo 69 
        ''SE ACTIVA EN EL PERIODO 2012 03

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset to 0 so that uncaptured workers outside the gate end with no charge.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' Only a CategoriaFactor of "S" in company "005" and branch "005" receives
                        ' the fixed SeguroVidaSindicato amount.
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function

End Class
