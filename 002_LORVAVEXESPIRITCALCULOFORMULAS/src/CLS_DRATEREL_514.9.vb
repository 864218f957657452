' Computes payroll deduction and day-count concepts for one worker in one period by reading and
' writing entries of a concept collection keyed by string codes such as "81", "TOTA" or "DIASF".
' Every method takes the same worker, period and collection triple and delivers its result by
' setting Cap1 and Total on collection entries, not through a return value. Most deductions copy a
' manually captured amount into Total. The day-count methods instead count matching rows in the
' shared tables gdtFALTAS, gdtAUSENTISMOSc or gdtINCAPACIDADES inside a date window chosen by
' gPARAMS02 settings, then apply caps. The rounding method reads TOTA and adjusts DEDU, so it
' depends on those entries already holding their values, and every method shows exceptions in a
' message box and then lets the run continue.
Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' Captured-amount pass-through: when entry "81" was captured by hand, its first captured value
    ''' becomes the total. When it was not captured, Total is not touched and keeps whatever it held
    ''' before this call. The worker and period parameters are not read here; the signature matches
    ''' the other concept methods.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            ' The handler only reports the error, prefixed with the method name; the caller is not
            ' told that the concept failed, and any entry already written stays written.
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for entry "82": Cap1 is copied into Total only when Capturado is set.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for entry "83".
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same pass-through for entry "84".
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for "84A"; the alphanumeric code shows that concept keys are strings, not
    ''' numbers.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same pass-through for entry "69".
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for entry "73".
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Deduction for hours not worked, with an optional fixed amount in Cap2.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike the pass-through methods, Total is reset first, so an uncaptured entry,
                ' or one captured with both values at 0, ends at 0 rather than keeping a stale
                ' amount.
                .Item("77").Total = 0

                If .Item("77").Capturado Then
                    '77-	DESCUENTO CADA HORA NO LABORADA QUE LE SEA DESCONTADA EN EL HORARIO LABORAL EVENTUAL ES EL CONCEPTO QUE SE UTILIZA PARA HACER OTRO DESCUENTO SIN TOMAR EN CUENTA LAS HORAS EXTRAS.
                    '15-12-2024 Solo se cobra lo que pusieron de horas no laboradas.
                    If .Item("77").Cap1 <> 0 Then
                        ' Hourly rate assumes an 8-hour day: SueldoDiario 400 and Cap1 3 gives 400
                        ' / 8 * 3 = 150.
                        .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    ' Cap2 is checked after Cap1, so a nonzero Cap2 replaces the hour-based
                    ' amount: with Cap1 3 and Cap2 200 the total is 200, not 150.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for entry "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for entry "86".
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for entry "87".
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same pass-through for entry "90".
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for entry "91".
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Not gated by Capturado: on every call Cap1 is overwritten with the amount returned by
    ''' CLS_CONCEPTO.GetSobreGiro, so any hand-entered value for "99" is replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside the innermost With, the bare .SecuenciaActual and .Clave resolve
                        ' to mPERIODO, so the period's key is passed; the worker's key must be
                        ' written out as mTRABAJADOR.Clave to be distinguished from it.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        ' Total mirrors the looked-up Cap1 with no further adjustment.
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net total for workers whose TipoPago, trimmed and upper-cased, is "EFECTIVO"; for
    ''' other pay types REDO, TOTA and DEDU are left untouched. It reads TOTA.Total, so it has to
    ''' run after that total is computed.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round without a mode uses banker's rounding, so midpoints go to the
                    ' even integer: 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    Dim REDO As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference must be taken before TOTA is overwritten below, otherwise it
                    ' would always be zero. Example: TOTA 1234.56 rounds to 1235, leaving -0.44;
                    ' TOTA 1234.40 rounds to 1234, leaving 0.40.
                    Dim DIFERENCIA As Double = .Item("TOTA").Total - REDO 'Diferencia
                    ' Rounding to cents removes binary floating-point residue, since 1234.56 -
                    ' 1235 is not exactly -0.44 as a Double.
                    DIFERENCIA = Math.Round(DIFERENCIA, 2)
                    .Item("REDO").Total = DIFERENCIA
                    .Item("TOTA").Total = REDO
                    ' The same signed difference is added into DEDU: +0.40 in the 1234.40 case and
                    ' -0.44 in the 1234.56 case. An exception between these assignments would
                    ' leave the earlier ones applied.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through for "DAGU"; the surrounding worker and period With blocks do not affect the
    ''' lookup, which resolves against mCONCEPTOS.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS DE AGUINALDO
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through for "DPTU", same shape as DAGU.
    ''' </summary>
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
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts unjustified absence days. A captured Cap1 wins. Otherwise, only when
    ''' gPARAMS02.PagoVigencia is "NO", type 'F' rows in gdtFALTAS for this worker inside the window
    ''' are counted. With any other PagoVigencia value and no capture, the entry is left as it was.
    ''' The method is Overridable, so a derived class can replace this rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '33   	c_DIASO_DiasPermisoSolidario
        '36 	PERMISOS POR PATERNIDAD No Se ve reflejado en la percepcion Dinero
        '69 	NOTAS CONSUMO
        '73 	CUOTA EMME
        '81 	MULTA SINDICAL
        '82 	GASTOS MEDICOS MENORES
        '83 	GASTOS MEDICOS MAYORES
        '84 	DUPLICADO GAFETE
        '84A 	LITE SUPPORT
        '85 	REPOSICION TARJETA VALES
        '86 	REPOSICION TARJETA NOMINA
        '87 	FONDO FIJO
        '90 	DESC. ANTICIPO NOMINA
        '91 	DESCUENTO IMSS POR INCAPACIDAD
        '99 	SOBREGIRO
        'REDO 	REDONDEO
        'TOTA 	TOTAL DE LAS PERCEPCIONES (SE APOYA EN ESTE CAMPO PARA EFECTOS DE RECALCULARLO EN CASO DE VISTO BUENO Y RELIQUIDACION)
        '   13	AGUINALDO 
        '14 	PTU 
        '15 	ISPT AGUINALDO 
        '17  	ISPT PTU
        '10	Bono de sobreproducción
        '54	Reinstalación por forma inadecuada de 3 días
        '35XG	COLABORATIVA GRAPON
        '35XB	COLABORATIVA BOYLER
        '35XP	COLABORATIVA POZOLERO
        '35XO	COLABORATIVA OTROS




        Try
            Dim DATTEMP As System.Data.DataRow()

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DIASF As Integer = 0
                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'buscar los dias que es tis data la secuencia de procesos
                                Dim mFiltro_Fechas As String
                                Dim FIni As Date
                                Dim FFin As Date
                                ' Window choice: "A" selects the period's cut-off dates; any other
                                ' value selects the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = mPERIODO.FechaCorteInicial
                                    FFin = mPERIODO.FechaCorteFinal
                                Else
                                    FIni = mPERIODO.FechaInicial
                                    FFin = mPERIODO.FechaFinal
                                End If
                                ' A worker whose last movement date falls inside the window only
                                ' has days counted from that date on. Example: window 01/03 to
                                ' 15/03 with FechaUltimoMov 10/03 becomes 10/03 to 15/03; a date
                                ' outside the window leaves it unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Single quotes in the worker key are doubled so the key stays one
                                ' literal in the DataTable.Select expression. Both date bounds are
                                ' inclusive and are written as dd/MM/yyyy text.
                                mFiltro_Fechas = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                'DIASF DiasFaltaInjustificada

                                DATTEMP = gdtFALTAS.Select(mFiltro_Fechas)
                                ' Each matching row counts as one day, so two rows for the same
                                ' date count twice, and no rows gives 0.
                                DIASF = DATTEMP.Length
                                ' Payroll type "1" caps the count at 6: 8 matching rows become 6,
                                ' while 5 stay 5. Other payroll types are not capped here.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And DIASF > 6 Then
                                    DIASF = 6
                                End If
                                ' Both Cap1 and Total receive the count, so later code reading
                                ' either field sees the same value.
                                .Item("DIASF").Cap1 = DIASF
                                .Item("DIASF").Total = DIASF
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
    ''' Paternity-leave days. There is no PagoVigencia gate, so an uncaptured entry is always
    ''' recomputed from type 'PP' rows in gdtAUSENTISMOSc, and no cap is applied to the count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mFiltro_Fechas As String
                        Dim DATTEMP As System.Data.DataRow()
                        Dim DPXP As Integer = 0
                        If .Item("DPXP").Capturado Then
                            .Item("DPXP").Total = .Item("DPXP").Cap1
                        Else
                            Dim FIni As Date
                            Dim FFin As Date
                            ' Uses TipoCorteAusentismo with the same window and last-movement rule
                            ' as DIASF.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FIni = mPERIODO.FechaCorteInicial
                                FFin = mPERIODO.FechaCorteFinal
                            Else
                                FIni = mPERIODO.FechaInicial
                                FFin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                FIni = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Same filter shape and column names as DIASF, but applied to a
                            ' different table with type code 'PP'.
                            mFiltro_Fechas = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            '36 	PERMISOS POR PATERNIDAD No se ve reflejado
                            DATTEMP = gdtAUSENTISMOSc.Select(mFiltro_Fechas)
                            ' One row per day; the raw count goes into both Cap1 and Total.
                            DPXP = DATTEMP.Length
                            .Item("DPXP").Cap1 = DPXP
                            .Item("DPXP").Total = DPXP
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' General-illness incapacity days, classification 'E' in gdtINCAPACIDADES. Capture and the
    ''' PagoVigencia gate work as in DIASF, but the window follows TipoCorteIncapacidades, and the
    ''' caps depend on the period category rather than the payroll type.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mFiltro_Fechas As String
                        Dim DATTEMP As System.Data.DataRow()
                        Dim DINCAP As Integer = 0
                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                'buscar los dias que es tis data la secuencia de procesos
                                Dim FIni As Date
                                Dim FFin As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FIni = mPERIODO.FechaCorteInicial
                                    FFin = mPERIODO.FechaCorteFinal
                                Else
                                    FIni = mPERIODO.FechaInicial
                                    FFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' This table uses CLAVE_TRABAJADOR and FECHA instead of cve146 and
                                ' fha194. Type 'I' together with clasificacion picks the kind of
                                ' incapacity counted.
                                mFiltro_Fechas = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                                'DINCAP 	DiasIncapacidadEG
                                DATTEMP = gdtINCAPACIDADES.Select(mFiltro_Fechas)
                                DINCAP = DATTEMP.Length
                                ' Mid(..., 1, 1) takes the first character of the period category:
                                ' an "S" period caps the count at 6 days.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And DINCAP > 6 Then
                                    DINCAP = 6
                                End If
                                ' A "Q" period caps at 15 only for workers with CategoriaFactor
                                ' "C" when gPARAMS02.PagoConfianza is set. For example, 18 rows
                                ' give 15 for such a worker and stay 18 for anyone else.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And DINCAP > 15 Then
                                    DINCAP = 15
                                End If
                                .Item("DINCAP").Cap1 = DINCAP
                                .Item("DINCAP").Total = DINCAP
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
    ''' Maternity incapacity days: same gate, window and caps as DINCAP, counting classification
    ''' 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mFiltro_Fechas As String
                        Dim DATTEMP As System.Data.DataRow()
                        Dim DIASM As Integer = 0
                        If .Item("DIASM").Capturado Then
                            .Item("DIASM").Total = .Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                'buscar los dias que es tis data la secuencia de procesos
                                Dim FIni As Date
                                Dim FFin As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FIni = mPERIODO.FechaCorteInicial
                                    FFin = mPERIODO.FechaCorteFinal
                                Else
                                    FIni = mPERIODO.FechaInicial
                                    FFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Only the clasificacion value differs from the DINCAP filter.
                                mFiltro_Fechas = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                                DATTEMP = gdtINCAPACIDADES.Select(mFiltro_Fechas)
                                DIASM = DATTEMP.Length
                                ' Same 6-day cap for "S" periods and 15-day cap for qualifying "Q"
                                ' periods as in DINCAP.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And DIASM > 6 Then
                                    DIASM = 6
                                End If
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And DIASM > 15 Then
                                    DIASM = 15
                                End If
                                .Item("DIASM").Cap1 = DIASM
                                .Item("DIASM").Total = DIASM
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
    ''' Work-risk incapacity days: same gate, window and caps as DINCAP, counting classification
    ''' 'T'.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'buscar por tipo de corte fechas
        Try
            Dim DATTEMP As System.Data.DataRow()

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mFiltro_Fechas As String
                        Dim DIAST As Integer = 0
                        If .Item("DIAST").Capturado Then
                            .Item("DIAST").Total = .Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                'buscar los dias que es tis data la secuencia de procesos
                                Dim FIni As Date
                                Dim FFin As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FIni = mPERIODO.FechaCorteInicial
                                    FFin = mPERIODO.FechaCorteFinal
                                Else
                                    FIni = mPERIODO.FechaInicial
                                    FFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                mFiltro_Fechas = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

                                DATTEMP = gdtINCAPACIDADES.Select(mFiltro_Fechas)
                                DIAST = DATTEMP.Length
                                ' Single-line form of the same 6-day cap for "S" periods.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And DIAST > 6 Then DIAST = 6

                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And DIAST > 15 Then
                                    DIAST = 15
                                End If
                                .Item("DIAST").Cap1 = DIAST
                                .Item("DIAST").Total = DIAST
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
    ''' Solidarity-leave days: mirrors DIASF, including the PagoVigencia gate, the
    ''' TipoCorteAusentismo window and the 6-day cap for payroll type "1", but counts type 'O' rows.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DATTEMP As System.Data.DataRow()


            'Cálculo de dias solidarios
            '33   	c_DIASO_DiasPermisoSolidario

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DIASO As Integer = 0
                        If .Item("DIASO").Capturado Then
                            .Item("DIASO").Total = .Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'buscar los dias que es tis data la secuencia de procesos
                                Dim mFiltro_Fechas As String
                                Dim FIni As Date
                                Dim FFin As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = mPERIODO.FechaCorteInicial
                                    FFin = mPERIODO.FechaCorteFinal
                                Else
                                    FIni = mPERIODO.FechaInicial
                                    FFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Same gdtFALTAS table and columns as DIASF, so the two counts
                                ' come from disjoint rows separated only by the tipo value.
                                mFiltro_Fechas = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='O')"

                                DATTEMP = gdtFALTAS.Select(mFiltro_Fechas)
                                DIASO = DATTEMP.Length
                                ' The cap is per concept, so a payroll type "1" worker can end
                                ' with up to 6 DIASO days and, separately, up to 6 DIASF days.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And DIASO > 6 Then
                                    DIASO = 6
                                End If
                                .Item("DIASO").Cap1 = DIASO
                                .Item("DIASO").Total = DIASO
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

End Class
