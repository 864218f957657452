' Computes payroll concept amounts for one worker and period, with each public method filling the
' Total (and sometimes Cap1) of one keyed item in the shared CLS_COLLECTION_CONCEPTOS passed in.
' Most methods simply carry a captured Cap1 into Total. A few derive the amount from the worker's
' SueldoDiario, company and type, from a lookup on CLS_CONCEPTO, or from counting rows in global
' DataTables filtered by a date window. Some methods read totals written by others (DNOM, TOTA,
' DEDU), so those concepts must be computed first. Every method catches its own exceptions and
' shows them in a message box, so a failure leaves the affected Total at whatever value it had and
' lets the caller carry on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_CRYSTAL_SFO_504 : Implements I_FORMULARIO

    ''' <summary>
    ''' A captured entry wins: Cap1 is copied to Total and the rule is skipped. Otherwise only
    ''' workers whose trimmed TipoTrabajador starts with "SM" are charged. Any other worker or
    ''' company leaves Total unchanged rather than setting it to zero.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS 
                With mTRABAJADOR
                ' The GoTo lands on the label just before the inner End With, so the calculation
                ' is skipped while both With blocks still close normally.
                If mCONCEPTOS.Item("77").Capturado Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1 : GoTo Siguiente
                    If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' Reads the DNOM total, so DNOM must already be calculated for this
                            ' worker; for example, 400 * 0.05 * 15 = 300.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        ' Company "004" gets a flat 284.0 no matter the salary or DNOM.
                        If .ClaveCompania.Trim = "004" Then mCONCEPTOS.Item("77").Total = 284.0
                    End If
Siguiente:     End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through rule: when the concept was captured, its Cap1 becomes its Total; when it was
    ''' not, Total is left as it was, not reset to zero. The methods for 78A, 79, 80, 81, 82, 83,
    ''' 84, 84A, 69, 73, 85, 86, 87, 90, 91, DAGU and DPTU have the same shape and differ only in
    ''' the item key.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " + ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " + ex.Message)
        End Try
    End Function
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " + ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " + ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " + ex.Message)
        End Try
    End Function
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " + ex.Message)
        End Try
    End Function
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The lowercase .item and then are the same member and keyword as .Item and Then,
                ' since Visual Basic identifiers and keywords are case-insensitive.
                If .item("69").Capturado then .item("69").Total = .item("69").Cap1              
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("73").Capturado then .item("73").Total = .item("73").Cap1              
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes Item("77"), the same key as d_77_CUOTA_SINDICAL_MUSICOS_, so when both run for one
    ''' worker the later call decides the final Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                With mTRABAJADOR
                    ' Total is reset first, so a concept that was not captured ends at zero
                    ' instead of keeping a value from an earlier call.
                    mCONCEPTOS.Item("77").Total = 0.0
                    If Not mCONCEPTOS.Item("77").Capturado Then Exit Function

                    ' Cap1 is taken as a number of hours, each priced at SueldoDiario / 8; for
                    ' example, 400 / 8 * 3 = 150.
                    If mCONCEPTOS.Item("77").Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                    End If

                    ' A nonzero Cap2 is taken as an explicit amount and replaces the hour-based
                    ' result, even when Cap1 was also given.
                    If mCONCEPTOS.Item("77").Cap2 <> 0.0 Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " + ex.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("85").Capturado then .item("85").Total = .item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
              If .item("86").Capturado then .item("86").Total = .item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
             If .item("87").Capturado then .item("87").Total = .item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
               If .item("90").Capturado then .item("90").Total = .item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try
    End Function
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("91").Capturado then .item("91").Total = .item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This concept is always recomputed and never taken from a capture: Cap1 is overwritten with
    ''' the CLS_CONCEPTO.GetSobreGiro result, and Total mirrors it.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS 
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside With mPERIODO, .SecuenciaActual and .Clave resolve to the period,
                        ' so the worker key has to be qualified explicitly through mTRABAJADOR.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to workers whose TipoPago, trimmed and upper-cased, equals EFECTIVO. The TOTA
    ''' total is rounded to whole units, and the removed fraction is stored in REDO and added to
    ''' DEDU, so TOTA and DEDU must be final before this runs.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS              
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round without a MidpointRounding argument rounds halves to the even
                    ' integer; for example, 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    Dim mENTERO As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The residue is the original minus the rounded value, so it is negative when
                    ' rounding went up; for example, 1234.56 gives 1235 and -0.44, and -0.44 is
                    ' then added to DEDU.
                    Dim mRESIDUO As Double = .Item("TOTA").Total - mENTERO
                    ' Rounding to two places removes binary floating-point leftovers from the
                    ' subtraction before the value is stored.
                    mRESIDUO = Math.Round(mRESIDUO, 2)
                    .Item("REDO").Total = mRESIDUO
                    .Item("TOTA").Total = mENTERO
                    .Item("DEDU").Total += .Item("REDO").Total
                End If             
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of tipo F for the worker in gdtFALTAS inside a date window and stores the count
    ''' as DIASF, unless the concept was captured, in which case Cap1 is used as is. Being
    ''' Overridable, a derived formula class can replace this rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sCadena As String, rows() As DataRow
                        Dim dFechaCorteIni As Date, dFechaCorteFin As Date
                        Dim vdias As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                            GoTo Siguiente
                        End If
                        ' The count is only built when gPARAMS02.PagoVigencia is "NO"; for any
                        ' other value neither Cap1 nor Total is touched, so DIASF keeps its
                        ' earlier value.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' A TipoCorteAusentismo of "A" selects the period's cut-off dates; any
                            ' other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaCorteIni = .FechaCorteInicial
                                dFechaCorteFin = .FechaCorteFinal
                            Else
                                dFechaCorteIni = .FechaInicial
                                dFechaCorteFin = .FechaFinal
                            End If
                            ' When the worker's last movement date falls inside the window,
                            ' counting starts there, so earlier days are ignored; a date outside
                            ' the window leaves the start unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= dFechaCorteIni And mTRABAJADOR.FechaUltimoMov <= dFechaCorteFin Then dFechaCorteIni = mTRABAJADOR.FechaUltimoMov
                            ' Apostrophes in the key are doubled so the DataTable filter literal
                            ' stays well formed; both date bounds are inclusive, and each matching
                            ' row counts as one day.
                            sCadena = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dFechaCorteIni, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                            rows = gdtFALTAS.Select(sCadena)
                            vdias = rows.Length
                            ' Workers with ClaveTipoNomina "1" are capped at 6 days; for example,
                            ' 8 matching rows yield 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vdias > 6 Then vdias = 6
                            ' Writing Cap1 as well as Total makes the computed count visible to
                            ' any code that reads Cap1.
                            mCONCEPTOS.Item("DIASF").Cap1 = vdias
                            mCONCEPTOS.Item("DIASF").Total = vdias
                        End If
Siguiente:
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same windowing as DIASF but has no PagoVigencia check, so it runs for every worker
    ''' whose concept was not captured. It counts rows of tipo PP in gdtAUSENTISMOSc and applies no
    ''' cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sCadena As String, rows() As DataRow
                        Dim dFechaCorteIni As Date, dFechaCorteFin As Date
                        Dim vdias As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            GoTo Siguiente
                        End If
                        ' Uses the absence cut-off setting, not the TipoCorteIncapacidades setting
                        ' used by DINCAP and DIASM.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFechaCorteIni = .FechaCorteInicial
                            dFechaCorteFin = .FechaCorteFinal
                        Else
                            dFechaCorteIni = .FechaInicial
                            dFechaCorteFin = .FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= dFechaCorteIni And mTRABAJADOR.FechaUltimoMov <= dFechaCorteFin Then dFechaCorteIni = mTRABAJADOR.FechaUltimoMov
                        sCadena = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dFechaCorteIni, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        rows = gdtAUSENTISMOSc.Select(sCadena)
                        vdias = rows.Length                       
                        mCONCEPTOS.Item("DPXP").Cap1 = vdias
                        mCONCEPTOS.Item("DPXP").Total = vdias
Siguiente:
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sCadena As String, rows() As DataRow
                        Dim dFechaCorteIni As Date, dFechaCorteFin As Date
                        Dim vdias As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                            GoTo Siguiente
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dFechaCorteIni = .FechaCorteInicial
                                dFechaCorteFin = .FechaCorteFinal
                            Else
                                dFechaCorteIni = .FechaInicial
                                dFechaCorteFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= dFechaCorteIni And mTRABAJADOR.FechaUltimoMov <= dFechaCorteFin Then dFechaCorteIni = mTRABAJADOR.FechaUltimoMov
                            sCadena = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(dFechaCorteIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            rows = gdtINCAPACIDADES.Select(sCadena)
                            vdias = rows.Length
                            ' A Categoria starting with S caps the count at 6. One starting with Q
                            ' caps it at 15, but only when CategoriaFactor is C and PagoConfianza
                            ' is set; for example, 20 rows give 15. The two caps never both apply
                            ' because they test different first letters.
                            If Mid(.Categoria, 1, 1) = "S" And vdias > 6 Then vdias = 6
                            If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vdias > 15 Then vdias = 15
                            mCONCEPTOS.Item("DINCAP").Cap1 = vdias
                            mCONCEPTOS.Item("DINCAP").Total = vdias
                        End If
Siguiente:
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Matches c_DINCAP_DiasIncapacidadEG except that it counts clasificacion M and stores DIASM,
    ''' so a rule change in one usually belongs in both.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sCadena As String, rows() As DataRow
                        Dim dFechaCorteIni As Date, dFechaCorteFin As Date
                        Dim vdias As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                            GoTo Siguiente
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dFechaCorteIni = .FechaCorteInicial
                                dFechaCorteFin = .FechaCorteFinal
                            Else
                                dFechaCorteIni = .FechaInicial
                                dFechaCorteFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= dFechaCorteIni And mTRABAJADOR.FechaUltimoMov <= dFechaCorteFin Then dFechaCorteIni = mTRABAJADOR.FechaUltimoMov
                            sCadena = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(dFechaCorteIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            rows = gdtINCAPACIDADES.Select(sCadena)
                            vdias = rows.Length
                            ' Same caps as DINCAP: 6 for categories starting with S, and 15 for Q
                            ' with factor C when PagoConfianza is on; counts below the cap, such
                            ' as 4 rows, pass through unchanged.
                            If Mid(.Categoria, 1, 1) = "S" And vdias > 6 Then vdias = 6
                            If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vdias > 15 Then vdias = 15
                            mCONCEPTOS.Item("DIASM").Cap1 = vdias
                            mCONCEPTOS.Item("DIASM").Total = vdias
                        End If
Siguiente:
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function

End Class
