' Implements payroll concept formulas for one worker and period as a part of a class that
' implements I_FORMULARIO. Each method receives the worker, the period and the concept collection,
' and writes its results into concept items looked up by code string. Most manual concepts copy
' the captured amount Cap1 into Total. A few compute a value when nothing was captured, from the
' worker's salary, from other concepts' totals, or by counting rows in shared absence and
' disability DataTables chosen by the global gPARAMS02 settings. The concept collection is the
' shared state, so a method that reads another concept (DNOM, TOTA, DEDU) needs that concept
' computed first. Every method catches its own exceptions, shows a message box prefixed with its
' own name and returns without rethrowing, so the run continues and any values already written
' stay in place.
Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO


#Region "SECCION DE CONCEPTOS MANUALES"

    ''' <summary>
    ''' A captured amount on concept 77 always wins. Otherwise the first two characters of the
    ''' trimmed worker type must be "SM", and the company key then selects the formula. Any other
    ''' company leaves Total as it already was.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    ' Mid with start 1 and length 2 takes a prefix, so any worker type beginning
                    ' with "SM" qualifies, such as "SM" itself or "SMX".
                    If Mid(oTRABAJADOR.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                        'Path: SIRH03	--	Menú: 05.1	--	Opción: 03
                        'CÓDIGO A DESARROLLAR:
                        'Cáipulco es 001 y Valnelor 002.
                        If oTRABAJADOR.ClaveCompania.Trim = "001" Or oTRABAJADOR.ClaveCompania.Trim = "002" Then
                            ' Five percent of the daily salary times the days in concept DNOM, so
                            ' DNOM must already be totalled for this worker. Example: SueldoDiario
                            ' 500 and DNOM 15 give 500 × 0.05 × 15 = 375.
                            .Item("77").Total = oTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total '''22/11/2022 s20221122 Nómina Diferenciales
                        End If

                        'Path: SIRH04	--	Menú: 05.1	--	Opción: 03
                        'CÓDIGO A DESARROLLAR:
                        'Orizaba es 004
                        If oTRABAJADOR.ClaveCompania.Trim = "004" Then
                            ' Company "004" gets a flat amount regardless of salary or days
                            ' worked.
                            .Item("77").Total = 284.0
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured amount only. When the concept is not captured, Total is not reset here,
    ''' so it keeps whatever value the collection already held.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Path: SIRH	--	Menú: 03.2	--	Opción: 04
                '~/Procesos/Operaciones/REGISTRO_ESTACIONAMIENTO.aspx?Id=1016

                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-to-total copy as the other manual deductions, keyed on "78A".
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Path: SIRH	--	Menú: 03.2	--	Opción: 04
                '~/Procesos/Taquillas/Registro_Avion.aspx?Id=1015

                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured amount for concept 79; nothing is derived from the worker or period.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Path: SIRH	--	Menú: 05.2	--	Opción: 02
                '~/AUNAV.aspx?id=1037
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 80 to 83 follow the same rule: a captured Cap1 becomes Total, otherwise nothing
    ''' changes.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Path: SIRH	--	Menú: 05.2	--	Opción: 02
                '~/Procesos/Nominas/CalculoNominas/FormularioSindicalHuelga_AAST.aspx?id=10004XXX
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Path: SIRH	--	Menú: 05.2	--	Opción: 02
                '~/Procesos/Nominas/CalculoNominas/FormularioSindicalHuelga_AAST.aspx?id=10004XXX
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Path: SIRH	--	Menú: 05.2	--	Opción: 02
                '~/Procesos/Nominas/CalculoNominas/FormularioSindicalHuelga_AAST.aspx?id=10004XXX
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Path: SIRH	--	Menú: 05.2	--	Opción: 02
                '~/Procesos/Nominas/CalculoNominas/FormularioSindicalHuelga_AAST.aspx?id=10004XXX
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured amount for concept 84 is passed through unchanged.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Path: SIRH	--	Menú: Procesos	--	Opción: 02
                '~/Procesos/GafeteIdentificacion/Solicitud_GafeteIdentificacion.aspx?Id=6014
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Passes the captured amount for "84A" through to Total.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Path: SIRH	--	Menú: 05.02	--	Opción: 07
                '~/Procesos/Nominas/CalculoNominas/Lite_support.aspx?Id=108282
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 69 takes its Total only from capture.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 73 takes its Total only from capture.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same concept key "77" as d_77_CUOTA_SINDICAL_MUSICOS_, so whichever of the two
    ''' runs later decides the final Total. Unlike the other manual concepts, Total is reset to zero
    ''' first, so an uncaptured concept always ends at 0.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                .Item("77").Total = 0.0
                If .Item("77").Capturado Then
                    ' Cap1 is a number of hours, priced at the daily salary divided by an 8-hour
                    ' day. Example: SueldoDiario 400 and Cap1 3 give 50 × 3 = 150.
                    If .Item("77").Cap1 <> 0.0 Then
                        .Item("77").Total = (oTRABAJADOR.SueldoDiario / 8.0) * .Item("77").Cap1
                    End If

                    ' A nonzero Cap2 is a direct amount and replaces the hour-based result. If
                    ' both are set, Cap2 wins because it is applied last.
                    If .Item("77").Cap2 <> 0.0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 85 to 91 copy the captured amount to Total and are left untouched when not
    ''' captured.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function


    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function


    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function


    '22/11/2022 s20221122 Nómina Diferenciales
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO

                ' Runs regardless of Capturado: Cap1 is always overwritten with the value looked
                ' up by trimmed worker key, the period's current sequence and the period key, so a
                ' hand-entered amount does not survive this method.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(oTRABAJADOR.Clave.Trim, oPERIODO.SecuenciaActual, oPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "SECCION DE CONCEPTOS CALCULADOS"

    ''' <summary>
    ''' Rounding applies only to workers whose trimmed, upper-cased payment type is "EFECTIVO"; all
    ''' others keep TOTA, REDO and DEDU untouched. It needs TOTA and DEDU already totalled, so it
    ''' must run after them.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then

                    'Redondeo a entero del neto (TOTA)
                    Dim TOTA As Double = Math.Round(.Item("TOTA").Total, 0)

                    'Resta el original menos el redondeado
                    Dim REDO As Double = .Item("TOTA").Total - TOTA
                    ' The difference is rounded to cents so floating-point noise does not reach
                    ' the concept. Example: TOTA 1234.56 rounds to 1235, giving REDO = 1234.56 −
                    ' 1235 = −0.44. Math.Round with no mode uses banker's rounding, so 1234.5
                    ' becomes 1234 and REDO becomes 0.50.
                    REDO = Math.Round(REDO, 2)

                    '' Se le asigna al concepto REDO Y retorna lo que quedo al concepto TOTA
                    .Item("REDO").Total = REDO
                    ' TOTA now holds the whole-number net. Running this again finds nothing to
                    ' round and sets REDO to 0.
                    .Item("TOTA").Total = TOTA
                    ' REDO is added into the deductions so DEDU stays consistent with the rounded
                    ' net. In the example DEDU falls by 0.44, matching the 0.44 rise in TOTA.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "SECCION DE CONCEPTOS CAPTURADOS"
    ''' <summary>
    ''' Aguinaldo days come only from capture; when not captured, Total is left as it was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PTU days come only from capture, in the same way as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absence days for the period when the concept was not captured. Each
    ''' matching row in gdtFALTAS counts as one day.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim DIASF As Integer = 0

            If oCONCEPTOS.Item("DIASF").Capturado Then
                oCONCEPTOS.Item("DIASF").Total = oCONCEPTOS.Item("DIASF").Cap1
            Else

                ' Days are counted only when PagoVigencia is "NO". With any other setting an
                ' uncaptured DIASF is neither counted nor reset.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strFiltro As String
                    Dim rrAUSENTISMOS() As System.Data.DataRow
                    Dim dteFechaINI As Date
                    Dim dteFechaFIN As Date
                    ' "A" chooses the period's cut-off dates as the counting window; any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dteFechaINI = oPERIODO.FechaCorteInicial
                        dteFechaFIN = oPERIODO.FechaCorteFinal
                    Else
                        dteFechaINI = oPERIODO.FechaInicial
                        dteFechaFIN = oPERIODO.FechaFinal
                    End If

                    ' A worker whose last movement falls inside the window is counted only from
                    ' that date, so absences before it are excluded. The end of the window stays
                    ' the same.
                    If oTRABAJADOR.FechaUltimoMov >= dteFechaINI And oTRABAJADOR.FechaUltimoMov <= dteFechaFIN Then
                        dteFechaINI = oTRABAJADOR.FechaUltimoMov
                    End If

                    'Captura de Faltas injustificadas
                    strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" & _
                                    " and (fha194>='" & Format(dteFechaINI, "dd/MM/yyyy") & "' and fha194<='" & Format(dteFechaFIN, "dd/MM/yyyy") & "')" & _
                                    " and (tipo ='F')"
                    ' Single quotes in the worker key are doubled to keep the filter expression
                    ' valid. The dates are inserted as dd/MM/yyyy text, and only rows of type 'F'
                    ' are counted.
                    rrAUSENTISMOS = gdtFALTAS.Select(strFiltro)

                    DIASF = rrAUSENTISMOS.Length

                    ' Payroll type "1" is capped at 6 days. Example: 8 matching rows give DIASF =
                    ' 6, while any other payroll type keeps 8.
                    If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASF > 6 Then
                        DIASF = 6
                    End If


                    ' The computed count is stored in Cap1 as well as Total, so code that reads
                    ' Cap1 sees the same number it would see for a captured value.
                    oCONCEPTOS.Item("DIASF").Cap1 = DIASF
                    oCONCEPTOS.Item("DIASF").Total = DIASF
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave days in the same way as DIASF, but with no PagoVigencia gate and no
    ''' cap. It reads rows of type 'PP' from gdtAUSENTISMOSc.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim DPXP As Integer = 0

            If oCONCEPTOS.Item("DPXP").Capturado Then
                oCONCEPTOS.Item("DPXP").Total = oCONCEPTOS.Item("DPXP").Cap1
            Else
                Dim strFiltro As String
                Dim rrAUSENTISMOS() As System.Data.DataRow
                Dim dteFechaINI As Date
                Dim dteFechaFIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dteFechaINI = oPERIODO.FechaCorteInicial
                    dteFechaFIN = oPERIODO.FechaCorteFinal
                Else
                    dteFechaINI = oPERIODO.FechaInicial
                    dteFechaFIN = oPERIODO.FechaFinal
                End If

                ' The window starts at the last movement date when that date lies inside the
                ' window, as in DIASF.
                If oTRABAJADOR.FechaUltimoMov >= dteFechaINI And oTRABAJADOR.FechaUltimoMov <= dteFechaFIN Then
                    dteFechaINI = oTRABAJADOR.FechaUltimoMov
                End If

                'Captura de Ausentismos tipo permiso de paternidad
                strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" & _
                                " and (fha194>='" & Format(dteFechaINI, "dd/MM/yyyy") & "' and fha194<='" & Format(dteFechaFIN, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='PP')"
                ' Each matching absence row counts as one day of paternity leave.
                rrAUSENTISMOS = gdtAUSENTISMOSc.Select(strFiltro)

                DPXP = rrAUSENTISMOS.Length

                oCONCEPTOS.Item("DPXP").Cap1 = DPXP
                oCONCEPTOS.Item("DPXP").Total = DPXP
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness disability days from gdtINCAPACIDADES. The window is chosen by
    ''' TipoCorteIncapacidades rather than by the absence cut-off setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim DINCAP As Integer = 0

            If oCONCEPTOS.Item("DINCAP").Capturado Then
                oCONCEPTOS.Item("DINCAP").Total = oCONCEPTOS.Item("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strFiltro As String
                    Dim rrINCAPACIDADES() As System.Data.DataRow
                    Dim dteFechaINI As Date
                    Dim dteFechaFIN As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dteFechaINI = oPERIODO.FechaCorteInicial
                        dteFechaFIN = oPERIODO.FechaCorteFinal
                    Else
                        dteFechaINI = oPERIODO.FechaInicial
                        dteFechaFIN = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= dteFechaINI And oTRABAJADOR.FechaUltimoMov <= dteFechaFIN Then
                        dteFechaINI = oTRABAJADOR.FechaUltimoMov
                    End If

                    'Captura de Incapacidades mayores al dia 3 General
                    strFiltro = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" & _
                                " and (FECHA>='" & Format(dteFechaINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dteFechaFIN, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='I') and (clasificacion = 'E')"
                    ' Rows must belong to the worker, fall within the window, have type 'I' and
                    ' classification 'E'. This table's worker and date columns are named
                    ' CLAVE_TRABAJADOR and FECHA.
                    rrINCAPACIDADES = gdtINCAPACIDADES.Select(strFiltro)

                    DINCAP = rrINCAPACIDADES.Length

                    'Se agrego validacion para empleados de gobierno GOB
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" And DINCAP > 6 Then
                        ' A period category starting with "S" is capped at 6 days. Example: 9
                        ' matching rows give DINCAP = 6.
                        DINCAP = 6
                    End If

                    ' A period category starting with "Q", with worker factor "C" and
                    ' PagoConfianza enabled, is capped at 15 days. The two caps cannot both apply
                    ' because they test different first letters.
                    If Mid(oPERIODO.Categoria, 1, 1) = "Q" And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                        If DINCAP > 15 Then DINCAP = 15
                    End If

                    oCONCEPTOS.Item("DINCAP").Cap1 = DINCAP
                    oCONCEPTOS.Item("DINCAP").Total = DINCAP
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity disability days in the same way as DINCAP, differing only in classification
    ''' 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim DIASM As Integer = 0

            If oCONCEPTOS.Item("DIASM").Capturado Then
                oCONCEPTOS.Item("DIASM").Total = oCONCEPTOS.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strFiltro As String
                    Dim rrINCAPACIDADES() As System.Data.DataRow
                    Dim dteFechaINI As Date
                    Dim dteFechaFIN As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dteFechaINI = oPERIODO.FechaCorteInicial
                        dteFechaFIN = oPERIODO.FechaCorteFinal
                    Else
                        dteFechaINI = oPERIODO.FechaInicial
                        dteFechaFIN = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= dteFechaINI And oTRABAJADOR.FechaUltimoMov <= dteFechaFIN Then
                        dteFechaINI = oTRABAJADOR.FechaUltimoMov
                    End If

                    'Captura de Incapacidades mayores al dia 3 Maternidad
                    strFiltro = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" & _
                                " and (FECHA>='" & Format(dteFechaINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dteFechaFIN, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='I') and (clasificacion = 'M')"
                    ' Only rows of type 'I' with classification 'M' in the window are counted.
                    rrINCAPACIDADES = gdtINCAPACIDADES.Select(strFiltro)


                    DIASM = rrINCAPACIDADES.Length


                    'Se agrego validacion para empleados de gobierno GOB
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" And DIASM > 6 Then
                        DIASM = 6
                    End If
                    ' The same 6-day cap for "S" periods and 15-day cap for confidence workers in
                    ' "Q" periods apply as for general illness.
                    If Mid(oPERIODO.Categoria, 1, 1) = "Q" And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                        If DIASM > 15 Then DIASM = 15
                    End If
                    ' Cap1 and Total both receive the capped count.
                    oCONCEPTOS.Item("DIASM").Cap1 = DIASM
                    oCONCEPTOS.Item("DIASM").Total = DIASM
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region


End Class
