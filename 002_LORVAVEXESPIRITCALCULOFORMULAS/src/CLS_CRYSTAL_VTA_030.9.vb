' Holds payroll concept formulas that work on one worker and one period. Each public function
' reads the worker, the period and the shared concept collection, and writes its result into the
' collection's Total for a fixed key (sometimes Cap1 too) instead of returning it. Most deductions
' only copy the captured Cap1 into Total when Capturado is set, and otherwise leave Total as they
' found it. Some formulas read concepts that must already be computed, such as DNOM for the
' musicians' fee or TOTA and DEDU for rounding, so the caller's order matters. The day concepts
' count rows of shared tables in MOD_TABLAS over a date window chosen by gPARAMS02 settings. Every
' function catches its own exceptions and shows them in a message box, so the run continues.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Windows.Forms
Imports Core = Minetra.AppCore


Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO


    '-------------------------------------------------------
    '  F  O  R  M  U  L  A  S
    '-------------------------------------------------------


    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_77_CUOTA_SINDICAL_MUSICOS_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	093	093	Cuota sindical	Cantidad	Haber		No	Si	No		No			[77]	3	[77]		[77]	<>0	[1]<>NULL	[77].Capturar(0,0,0,0,0,Haber);	True
        Try
            ' The inner With on the worker shadows the outer With on the collection. Inside it, a
            ' leading dot means a worker member, so every concept lookup is written out in full.
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured amount wins outright: Total takes Cap1 and the company rule below
                    ' is skipped, even for workers whose type does not start with SM.
                    If mCONCEPTOS.Item("77").Capturado Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1 : Exit Function
                    ' Only the first two characters of the trimmed worker type are compared, so
                    ' any type beginning with SM qualifies.
                    If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        ' For companies 001 and 002 the fee is 5% of the daily salary times the
                        ' DNOM total, so DNOM must be computed before this runs. For example,
                        ' SueldoDiario 400 and DNOM 15 give 400 × 0.05 × 15 = 300.
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        ' Company 004 takes a flat 284 whatever the salary. For any other company,
                        ' or a worker whose type is not SM, Total is not written and keeps the
                        ' value it had on entry.
                        If .ClaveCompania.Trim = "004" Then mCONCEPTOS.Item("77").Total = 284
                    End If
                End With
            End With
        Catch ex As Exception
            ' The exception is shown with the function name and then swallowed, so the payroll run
            ' goes on with whatever this concept held when the error occurred.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only deduction: nothing is computed, and the amount entered for key 78 becomes the
    ''' deduction.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_78_ESTACIONAMIENTO_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	108	108	Estacionamiento	Cantidad	Haber		No	Si	No		No			[78]	13	[78]		[78]	<>0	[1]<>NULL	[78].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                ' When Capturado is false, Total is left untouched rather than zeroed, so any
                ' value the collection already held for 78 survives the call.
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-only pattern, under the upper-case collection key 78A.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_78A_PAGO_BOLETOS_AVION_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	115	115	Pago boletos de avión	Cantidad	Haber		No	Si	No		No			[78a]	17	[78a]		[78a]	<>0	[1]<>NULL	[78a].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_79_AGUINALDO_SINDICATO_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	116	116	Aguinaldo Sindicato	Cantidad	Haber		No	Si	No		No			[79]	17	[79]		[79]	<>0	[1]<>NULL	[79].Capturar(0,0,0,0,0,Haber);	True
        Try
            ' Only the collection is opened with With here, so the leading dots below are concept
            ' lookups.
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only concept for key 80; an uncaptured entry keeps its prior Total.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_80_AYUDA_PRO_FAMILIAR_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	120	120	Ayuda pro-familiar	Cantidad	Haber		No	Si	No		No			[80]	17	[80]		[80]	<>0	[1]<>NULL	[80].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try

    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_81_MULTA_SINDICAL_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	123	123	Multa Sindical	Cantidad	Haber		No	Si	No		No			[81]	17	[81]		[81]	<>0	[1]<>NULL	[81].Capturar(0,0,0,0,0,Haber);	False
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Keys 82 and 83 are separate entries, each filled only from its own captured amount.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_82_GASTOS_MEDICOS_MENORES_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	142	142	Gastos médicos menores	Cantidad	Haber		No	Si	No		No			[82]	20	[82]		[82]	<>0	[1]<>NULL	[82].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_83_GASTOS_MEDICOS_MAYORES_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	143	143	Gastos médicos Mayores	Cantidad	Haber		No	Si	No		No			[83]	20	[83]		[83]	<>0	[1]<>NULL	[83].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_84_DUPLICADO_GAFETE_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	147	147	Duplicado de Gafete	Cantidad	Haber		No	Si	No		No			[84]	20	[84]		[84]	<>0	[1]<>NULL	[84].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only deduction stored under the key 84A, separate from key 84.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_84A_LITE_SUPPORT_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	148	148	Lite Support	Cantidad	Haber		No	Si	No		No			[84A]	20	[84A]		[84A]	<>0	[1]<>NULL	[84A].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_69_NotasConsumo_ DESCUENTOS DEDUCCIONES Deducción COMPLETO 0 069 069 Notas consumo Cantidad Haber No Si No   No   [69] 8 [69] [69] <>0 [1]<>NULL [69].Capturar(0,0,0,0,0,Haber); True
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only concept for key 73, following the same Cap1-to-Total copy.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_73_CuotaEMME_ DESCUENTOS DEDUCCIONES Deducción COMPLETO 0 073 073 Cuota EMME Cantidad Haber No Si No   Si   [73] 3 [73] [73] <>0 [1]<>NULL [73].Capturar(0,0,0,0,0,Haber); True
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Writes to the same key 77 as d_77_CUOTA_SINDICAL_MUSICOS_, so whichever of the two runs
    ''' later decides the concept's final Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_77_HrsNoLaboradas_ DESCUENTOS DEDUCCIONES Deducción COMPLETO 0 077 077 Horas no laboradas Cantidad Haber No Si No   No Noche Cena [77] 2 [77] [77] <>0 [1]<>NULL [77].Capturar(0,0,0,0,0,Haber); True
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Total is reset to 0 first. Unlike the capture-only concepts, an uncaptured
                    ' 77 therefore ends at zero instead of keeping an earlier value.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is treated as hours at an hourly rate of the daily salary divided
                        ' by 8. For example, SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = ((.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1)
                        ' A non-zero Cap2 is a direct amount and, being checked second, replaces
                        ' the hour-based figure. With Cap1 3 and Cap2 200 the Total is 200.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Capture-only deduction for key 85; nothing is read from the worker or the period.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' d_85_ReposicionTarjetaVales_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	066	066	Reposición Tarjeta Vales	Cantidad	Haber			Si	No		Si				[85]		[85]		[85]	<>0	[1]<>NULL	[85].Capturar(0,0,0,0,0,Haber);	False
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_86_ReposicionTarjetaNomina_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	125	125	Reposición Tarjeta Nómina	Cantidad	Haber		No	Si	No		No			[86]	17	[86]		[86]	<>0	[1]<>NULL	[86].Capturar(0,0,0,0,0,Haber);	False
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_87_FONDO_FIJO_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	095	095	Fondo Fijo	Cantidad	Haber		No	Si	No		No			[87]	8	[87]		[87]	<>0	[1]<>NULL	[87].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Keys 90 and 91 are independent entries, each copied only from its own Cap1.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_90_DESC_ANTICIPO_NOMINA_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	110	110	Desc. Anticipo Nomina	Cantidad	Haber		No	Si	No		No			[90]	11	[90]		[90]	<>0	[1]<>NULL	[90].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_91_DESC_ANTICIPO_NOMINA_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	0	111	111	Desc. Anticipo Nomina	Cantidad	Haber		No	Si	No		No			[91]	11	[91]		[91]	<>0	[1]<>NULL	[91].Capturar(0,0,0,0,0,Haber);	True
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1 : Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Not gated by Capturado: every run replaces Cap1 with the value from
    ''' CLS_CONCEPTO.GetSobreGiro, so a hand-entered amount for 99 does not survive.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_99_SobreGiro_	PERCEPCIONES	DEDUCCIONES	Deducción	COMPLETO	0	SOG	SOG	Sobre Giro	Pesos	Haber		Si	Si	No		No			[99]	3	[99]		[99]	<>0	[1]<>NULL	x=[99];x.Capturar(0,0,999,0,0,Haber);	False
        Dim lValue As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside the innermost With on the period, .SecuenciaActual and .Clave are
                        ' period members, while the worker key is spelled out and trimmed.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        ' Total copies the fetched Cap1, so both fields hold the same amount after
                        ' the call.
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                        Exit Function
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function


    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_REDO_REDONDEO_	DESCUENTOS	DEDUCCIONES	Deducción	COMPLETO	999	999	999	REDONDEO	Cantidad	Haber		No	No	No		No			[REDO]	9999	 		[REDO]	<>0	   ([TRABAJADOR].TipoPago=Efectivo)	x = [TOTA]; int-x;x += x+[REDO]; + = [DEDU]	False
        Try
            With mCONCEPTOS
                ' Applies only when the worker's payment type, trimmed and upper-cased, equals
                ' EFECTIVO. Other payment types leave TOTA, REDO and DEDU untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim pesos As Double
                    Dim decimal_ As Double
                    pesos = CDbl(.Item("TOTA").Total)
                    ' Math.Round without a mode rounds halves to the even integer, so 1234.5
                    ' becomes 1234 and 1235.5 becomes 1236.
                    pesos = Math.Round(pesos, 0)
                    ' The residue is taken from TOTA before it is replaced below, so this step
                    ' must stay ahead of that assignment or the residue would always be zero.
                    decimal_ = CDbl(.Item("TOTA").Total) - pesos
                    ' Rounding to two places removes floating-point noise from the subtraction.
                    ' The residue lies between -0.5 and 0.5.
                    decimal_ = Math.Round(decimal_, 2)

                    ' For example, TOTA 1234.56 gives pesos 1235 and REDO -0.44, while TOTA
                    ' 1234.40 gives pesos 1234 and REDO 0.40.
                    .Item("REDO").Total = decimal_

                    .Item("TOTA").Total = pesos

                    ' REDO is added into DEDU, so TOTA and DEDU must both be final before this
                    ' runs. A second run finds TOTA already whole, sets REDO to 0 and leaves DEDU
                    ' unchanged.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Day concept that only takes a captured value. The innermost With is the collection, so the
    ''' worker and period blocks play no part in the lookup.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'C	c_DAGU_DIAS_AGUINALDO_	MDIAS	DEDUCCIONES	Deducción	AVANZAR	969	969	969	MDAGU	Dias	Haber

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1 : Exit Function
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-only rule for key DPTU; with no capture, its Total keeps the value it had on
    ''' entry.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_DPTU_DIAS_PTU_	MDIAS	DEDUCCIONES	Deducción	AVANZAR	970	970	970	MDPTU	Dias	Haber	100			No			50	0	False	55000  - EFI14134
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1 : Exit Function
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts unjustified absence days as the worker's rows of type F in gdtFALTAS inside the
    ''' chosen window, unless a value was captured. Being Overridable, a derived class can replace
    ''' the rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_DIASF_DiasFaltaInjustificada	MDIAS	PERCEPCIONES	Deducción	AVANZAR	906	DIASF	906	Dias de falta Injustificada	Dias	Haber		No	No	Si	Si	No			[DIASF]	<>0		[DIASF]	[DIASF]	<=31	True	0	0	5	0	False	<grid codeDescription="" /> 
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim vDias As Integer = 0
                        ' A captured figure takes precedence and skips the table count entirely.
                        If .Item("DIASF").Capturado Then .Item("DIASF").Total = .Item("DIASF").Cap1 : Exit Function


                        ' Counting happens only when PagoVigencia is exactly NO. Otherwise neither
                        ' Cap1 nor Total is written, and both keep their values on entry.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim lsWhere As String
                            Dim lrRow() As DataRow

                            Dim vInicial As Date
                            Dim vFinal As Date

                            ' TipoCorteAusentismo A selects the period's cut-off dates. Any other
                            ' value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                vInicial = mPERIODO.FechaCorteInicial
                                vFinal = mPERIODO.FechaCorteFinal
                            Else
                                vInicial = mPERIODO.FechaInicial
                                vFinal = mPERIODO.FechaFinal
                            End If


                            ' If the worker's last movement falls inside the window, counting
                            ' starts from that date. For example, a window from the 1st to the
                            ' 15th with a movement on the 10th counts only the 10th through the
                            ' 15th.
                            If mTRABAJADOR.FechaUltimoMov >= vInicial And mTRABAJADOR.FechaUltimoMov <= vFinal Then vInicial = mTRABAJADOR.FechaUltimoMov


                            ' Single quotes in the worker key are doubled so the key stays one
                            ' literal in the DataTable.Select filter. Both date bounds are
                            ' inclusive and are written as dd/MM/yyyy text.
                            lsWhere = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(vInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                            lrRow = MOD_TABLAS.gdtFALTAS.Select(lsWhere)

                            ' Each matching row counts as one day, so two rows for the same date
                            ' add two days.
                            vDias = lrRow.Length

                            ' Workers with payroll type 1 are capped at 6 days; 8 matching rows
                            ' give 6. Other payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then vDias = 6

                            ' Both Cap1 and Total receive the count, so later code reading either
                            ' field sees the same number.
                            .Item("DIASF").Cap1 = vDias
                            .Item("DIASF").Total = vDias

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity leave days as rows of type PP in gdtAUSENTISMOSc. It uses the same window
    ''' rules as unjustified absences but has no PagoVigencia gate and no day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_DPXP_DiasPermisoPaternidad	MDIAS	PERCEPCIONES	Ausentismo	AVANZAR	919	DPXP	919	Dias Permiso x paternidad	Dias	Haber			No	No	Si	Si	No			[DPXP]	<>0		[DPXP]	[DPXP]	<=30	True	0	0	1	0	False	<grid codeDescription="" /> -- Concepto auxiliar
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim vDias As Integer = 0
                        If .Item("DPXP").Capturado Then .Item("DPXP").Total = .Item("DPXP").Cap1 : Exit Function


                        Dim lsWhere As String
                        Dim lrRow() As DataRow

                        Dim vInicial As Date
                        Dim vFinal As Date

                        ' Shares the absence cut-off setting with c_DIASF_DiasFaltaInjustificada,
                        ' so changing TipoCorteAusentismo moves both windows together.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vInicial = mPERIODO.FechaCorteInicial
                            vFinal = mPERIODO.FechaCorteFinal
                        Else
                            vInicial = mPERIODO.FechaInicial
                            vFinal = mPERIODO.FechaFinal
                        End If


                        If mTRABAJADOR.FechaUltimoMov >= vInicial And mTRABAJADOR.FechaUltimoMov <= vFinal Then vInicial = mTRABAJADOR.FechaUltimoMov


                        ' Filters on the same cve146 and fha194 columns as the absence table, with
                        ' the same quote doubling and inclusive bounds.
                        lsWhere = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(vInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        lrRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(lsWhere)

                        vDias = lrRow.Length

                        ' Always written when not captured, so a worker with no PP rows ends with
                        ' 0 in both fields.
                        .Item("DPXP").Cap1 = vDias
                        .Item("DPXP").Total = vDias
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_DINCAP_DiasIncapacidadEG	MDIAS	PERCEPCIONES	Ausentismo	AVANZAR	908	DINCAP	908	Dias incapacidad E/G	Dias	Haber			No	No	Si	Si	No			[DINCAP]	<>0		[DINCAP]	[DINCAP]	<=31	True	0	0	10	0	False	<grid codeDescription="" /> 
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim vDias As Integer = 0
                        If .Item("DINCAP").Capturado Then .Item("DINCAP").Total = .Item("DINCAP").Cap1 : Exit Function


                        ' As with unjustified absences, nothing is counted or written unless
                        ' PagoVigencia is exactly NO.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim lsWhere As String
                            Dim lrRow() As DataRow

                            Dim vInicial As Date
                            Dim vFinal As Date

                            ' TipoCorteIncapacidades A selects the cut-off dates; any other value
                            ' uses the period's own dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                vInicial = mPERIODO.FechaCorteInicial
                                vFinal = mPERIODO.FechaCorteFinal
                            Else
                                vInicial = mPERIODO.FechaInicial
                                vFinal = mPERIODO.FechaFinal
                            End If


                            If mTRABAJADOR.FechaUltimoMov >= vInicial And mTRABAJADOR.FechaUltimoMov <= vFinal Then vInicial = mTRABAJADOR.FechaUltimoMov

                            ' Column names differ from the absence tables: the worker key is
                            ' CLAVE_TRABAJADOR and the date is FECHA.
                            lsWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(vInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            lrRow = MOD_TABLAS.gdtINCAPACIDADES.Select(lsWhere)

                            vDias = lrRow.Length

                            ' Periods whose Categoria starts with S are capped at 6 days; 9
                            ' matching rows give 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And vDias > 6 Then vDias = 6
                            ' A Categoria starting with Q caps at 15 only when the worker's
                            ' CategoriaFactor is C and PagoConfianza is True. Then 16 rows give
                            ' 15, but with any other factor they stay 16.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And vDias > 15 Then vDias = 15

                            .Item("DINCAP").Cap1 = vDias
                            .Item("DINCAP").Total = vDias

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same count and caps as c_DINCAP_DiasIncapacidadEG, but for class M rows of the incapacity
    ''' table.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_DIASM_DiasIncapacidadMaternidad	MDIAS	PERCEPCIONES	Ausentismo	AVANZAR	907	DIASM	907	Dias incapacidad maternidad	Dias	Haber			No	No	Si	Si	No			[DIASM]	<>0		[DIASM]	[DIASM]	<=31	True	0	0	10	0	False	<grid codeDescription="" /> 
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim vDias As Integer = 0
                        If .Item("DIASM").Capturado Then .Item("DIASM").Total = .Item("DIASM").Cap1 : Exit Function


                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim lsWhere As String
                            Dim lrRow() As DataRow

                            Dim vInicial As Date
                            Dim vFinal As Date

                            ' Uses the incapacity cut-off setting, so this window always matches
                            ' the one used for class E incapacities.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                vInicial = mPERIODO.FechaCorteInicial
                                vFinal = mPERIODO.FechaCorteFinal
                            Else
                                vInicial = mPERIODO.FechaInicial
                                vFinal = mPERIODO.FechaFinal
                            End If


                            If mTRABAJADOR.FechaUltimoMov >= vInicial And mTRABAJADOR.FechaUltimoMov <= vFinal Then vInicial = mTRABAJADOR.FechaUltimoMov

                            ' Only the clasificacion value differs from the class E filter; the
                            ' worker, date and type conditions are identical.
                            lsWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(vInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            lrRow = MOD_TABLAS.gdtINCAPACIDADES.Select(lsWhere)

                            vDias = lrRow.Length

                            ' The 6-day cap for S periods and the conditional 15-day cap for Q
                            ' periods apply exactly as for class E incapacities.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And vDias > 6 Then vDias = 6
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And vDias > 15 Then vDias = 15

                            .Item("DIASM").Cap1 = vDias
                            .Item("DIASM").Total = vDias

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function


End Class
