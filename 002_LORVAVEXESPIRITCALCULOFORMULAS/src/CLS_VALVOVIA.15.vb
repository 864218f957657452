' These methods fill in payroll concept totals for one worker and one period, and each reads and
' writes entries of the shared CONCEPTOS collection by concept code. Many come in pairs, where the
' "_R_" twin repeats the same rule on parallel keys ending in R (DVIGR, SEPDR, DAUSR, DPER) and
' leaves the plain keys alone. Call order matters, because later methods read totals that earlier
' ones set: DVIG needs DVAC, DIASC, DDESC and DPXP, SEPD needs DNOM, DVIG and DAUS, and PIMSP
' needs DAUS, DINCAP, DNOM and DPEND. Every method catches its own exceptions and shows them in a
' message box, so a failure leaves any totals already written in place and the run goes on. None
' of the functions returns a value, so callers get Nothing.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

#Region "Virtuales"

    ''' <summary>
    ''' Sets 49R to the sum of the totals of every concept whose key is in the comma-separated
    ''' ConceptosPrevisionSocial list, whose type is "P" and whose total is nonzero. For example,
    ''' with the list "A, B" and type-P totals A = 100 and B = 50, 49R becomes 150.
    ''' </summary>
    Public Function c_49_R_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS
            Dim Clave_Concepto As String
            Dim Concepto As CLS_CONCEPTO

            ' Zeroing first makes the sum start fresh, so running the method again on the same
            ' collection does not add the totals twice.
            CONCEPTOS("49R").Total = 0

            For Each Concepto In mCONCEPTOS
                ' The key and the list (spaces removed) are both wrapped in commas, so only whole
                ' keys match, the first and last entries included.
                Clave_Concepto = Concepto.Clave.Trim
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & Clave_Concepto & ",") > 0 And Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 Then
                    CONCEPTOS("49R").Total = CONCEPTOS("49R").Total + Concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_49_R_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets the vacation-day concept DVAC. A captured Cap1 wins only when it is nonzero, and with a
    ''' captured zero the existing Total is kept. Otherwise the worker's DiasVacaciones is used only
    ''' when it is positive, so zero or a negative count also keeps the old Total.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS
            Dim dias As Integer
            Dim rows As Integer = 0

            If CONCEPTOS("DVAC").Capturado Then
                If CONCEPTOS("DVAC").Cap1 <> 0 Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If
            Else

                dias = TRABAJADOR.DiasVacaciones


                If dias > 0 Then
                    CONCEPTOS("DVAC").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets DVIG to the worker's days worked minus the vacation-like days, unless a captured Cap1
    ''' overrides it. For example, 15 days worked with DVAC 3 and DDESC 2 gives 10.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias_vac As Double = 0
        Dim dias_aus As Double = 0
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                ' The four concepts subtracted here must already hold this period's values, so
                ' their methods have to run before this one.
                dias_vac = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DDESC").Total + CONCEPTOS("DPXP").Total
                ' This absence sum is used only in the PagoVigencia "NO" branch below and never
                ' changes DVIG directly.
                dias_aus = (CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + _
                                 CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + _
                                 CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total)

                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - dias_vac

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And CONCEPTOS("DVIG").Total > 6 And PERIODO.IsAnioFin = False Then
                    'en el año se pagan 6
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And dias_aus >= 6 And PERIODO.IsAnioFin = False Then
                        'en el año se pagan 6
                    ElseIf TRABAJADOR.ClaveTipoNomina.Trim = "2" And dias_aus >= 15 Then
                        ' When PagoVigencia is "NO", a payroll of type "2" with at least 15
                        ' absence days gets DVIG fixed at 15, whatever the subtraction gave.
                        CONCEPTOS("DVIG").Total = 15
                    Else

                    End If
                End If

                ' Stops the subtraction from going below zero, so 5 days worked against 7
                ' subtracted days gives 0 instead of -2.
                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Applies the DVIG rule to the R keys: it subtracts DVACR, DIASCR, DDESCR and DPXPR, sums the
    ''' R absence concepts for the type "2" override to 15, and clamps DVIGR at zero.
    ''' </summary>
    Public Function c_DVIG_R_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias_vac As Double = 0
        Dim dias_aus As Double = 0
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS


            If CONCEPTOS("DVIGR").Capturado = True Then
                CONCEPTOS("DVIGR").Total = CONCEPTOS("DVIGR").Cap1
            Else
                dias_vac = CONCEPTOS("DVACR").Total + CONCEPTOS("DIASCR").Total + CONCEPTOS("DDESCR").Total + CONCEPTOS("DPXPR").Total
                dias_aus = (CONCEPTOS("DIASFR").Total + CONCEPTOS("DINCAPR").Total + CONCEPTOS("DIASMR").Total + _
                                 CONCEPTOS("DIASTR").Total + CONCEPTOS("DIASOR").Total + CONCEPTOS("DIASPR").Total + _
                                 CONCEPTOS("DIASRR").Total + CONCEPTOS("DIASSR").Total)

                CONCEPTOS("DVIGR").Total = TRABAJADOR.DiasTrabajados - dias_vac

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And CONCEPTOS("DVIG").Total > 6 And PERIODO.IsAnioFin = False Then
                    'en el año se pagan 6
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And dias_aus >= 6 And PERIODO.IsAnioFin = False Then
                        'en el año se pagan 6
                    ElseIf TRABAJADOR.ClaveTipoNomina.Trim = "2" And dias_aus >= 15 Then
                        CONCEPTOS("DVIGR").Total = 15
                    Else

                    End If
                End If

                If CONCEPTOS("DVIGR").Total < 0 Then
                    CONCEPTOS("DVIGR").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_R_DiasTrabajados (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets SEPD.Cap1 to DNOM / 6 and SEPD.Total to DVIG / 6, so 12 valid days give a Total of 2.
    ''' When PagoVigencia is "NO" and DAUS is below 7, it also rescales the absence and rest day
    ''' totals in place and rebuilds DAUS from them. Running it twice in that case scales those
    ''' totals twice. DVIG reads DIASC and DDESC, so whether it runs before or after this method
    ''' decides whether it sees scaled values.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS
            Dim saldo_cierre As Integer = 0
            Dim saldo_anterior

            If gPARAMS02.PagoVigencia = "NO" Then
                saldo_anterior = CONCEPTOS("DNOM").Total / 6
            Else
                saldo_anterior = CONCEPTOS("DVIG").Total / 6
            End If


            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

            'aplica sept. dia cuando trabajas los 6
            If gPARAMS02.PagoVigencia = "NO" And CONCEPTOS("DAUS").Total < 7 Then

                ' Each total of at least 1 is multiplied by 1.1666, and anything below 1,
                ' including fractions, becomes 0. So 3 becomes 3.4998 and 0.5 becomes 0.
                CONCEPTOS("DIASF").Total = IIf(CONCEPTOS("DIASF").Total >= 1, CONCEPTOS("DIASF").Total * 1.1666, 0)
                CONCEPTOS("DIASM").Total = IIf(CONCEPTOS("DIASM").Total >= 1, CONCEPTOS("DIASM").Total * 1.1666, 0)
                CONCEPTOS("DIAST").Total = IIf(CONCEPTOS("DIAST").Total >= 1, CONCEPTOS("DIAST").Total * 1.1666, 0)
                CONCEPTOS("DIASO").Total = IIf(CONCEPTOS("DIASO").Total >= 1, CONCEPTOS("DIASO").Total * 1.1666, 0)
                CONCEPTOS("DIASP").Total = IIf(CONCEPTOS("DIASP").Total >= 1, CONCEPTOS("DIASP").Total * 1.1666, 0)
                CONCEPTOS("DIASR").Total = IIf(CONCEPTOS("DIASR").Total >= 1, CONCEPTOS("DIASR").Total * 1.1666, 0)
                CONCEPTOS("DIASS").Total = IIf(CONCEPTOS("DIASS").Total >= 1, CONCEPTOS("DIASS").Total * 1.1666, 0)
                CONCEPTOS("DIASC").Total = IIf(CONCEPTOS("DIASC").Total >= 1, CONCEPTOS("DIASC").Total * 1.1666, 0)
                CONCEPTOS("DDESC").Total = IIf(CONCEPTOS("DDESC").Total >= 1, CONCEPTOS("DDESC").Total * 1.1666, 0)
                ' DIASC, DDESC and DIASX are rescaled but are not part of the DAUS sum below.
                ' DINCAP is part of that sum but is not rescaled.
                CONCEPTOS("DIASX").Total = IIf(CONCEPTOS("DIASX").Total >= 1, CONCEPTOS("DIASX").Total * 1.1666, 0)
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total _
                                         + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + _
                                               CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Applies the SEPD rule to the R keys, deriving SEPDR from DNOMR and DVIGR and rescaling the R
    ''' absence totals. Unlike SEPD, it sets DAUSR to 7 whenever PagoVigencia is not "NO" or DAUSR
    ''' is already 7 or more.
    ''' </summary>
    Public Function c_SEPD_R_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS
            Dim saldo_cierre As Integer = 0
            Dim saldo_anterior

            If gPARAMS02.PagoVigencia = "NO" Then
                saldo_anterior = CONCEPTOS("DNOMR").Total / 6
            Else
                saldo_anterior = CONCEPTOS("DVIGR").Total / 6
            End If


            CONCEPTOS("SEPDR").Cap1 = CONCEPTOS("DNOMR").Total / 6
            CONCEPTOS("SEPDR").Total = CONCEPTOS("DVIGR").Total / 6

            'aplica sept. dia cuando trabajas los 6
            If gPARAMS02.PagoVigencia = "NO" And CONCEPTOS("DAUSR").Total < 7 Then

                ' The same threshold holds here: an R total of 2 becomes 2.3332, and 0.4 becomes
                ' 0.
                CONCEPTOS("DIASFR").Total = IIf(CONCEPTOS("DIASFR").Total >= 1, CONCEPTOS("DIASFR").Total * 1.1666, 0)
                CONCEPTOS("DIASMR").Total = IIf(CONCEPTOS("DIASMR").Total >= 1, CONCEPTOS("DIASMR").Total * 1.1666, 0)
                CONCEPTOS("DIASTR").Total = IIf(CONCEPTOS("DIASTR").Total >= 1, CONCEPTOS("DIASTR").Total * 1.1666, 0)
                CONCEPTOS("DIASOR").Total = IIf(CONCEPTOS("DIASOR").Total >= 1, CONCEPTOS("DIASOR").Total * 1.1666, 0)
                CONCEPTOS("DIASPR").Total = IIf(CONCEPTOS("DIASPR").Total >= 1, CONCEPTOS("DIASPR").Total * 1.1666, 0)
                CONCEPTOS("DIASRR").Total = IIf(CONCEPTOS("DIASRR").Total >= 1, CONCEPTOS("DIASRR").Total * 1.1666, 0)
                CONCEPTOS("DIASSR").Total = IIf(CONCEPTOS("DIASSR").Total >= 1, CONCEPTOS("DIASSR").Total * 1.1666, 0)
                CONCEPTOS("DIASCR").Total = IIf(CONCEPTOS("DIASCR").Total >= 1, CONCEPTOS("DIASCR").Total * 1.1666, 0)
                CONCEPTOS("DDESCR").Total = IIf(CONCEPTOS("DDESCR").Total >= 1, CONCEPTOS("DDESCR").Total * 1.1666, 0)
                CONCEPTOS("DIASXR").Total = IIf(CONCEPTOS("DIASXR").Total >= 1, CONCEPTOS("DIASXR").Total * 1.1666, 0)
                CONCEPTOS("DAUSR").Total = CONCEPTOS("DIASFR").Total + CONCEPTOS("DINCAPR").Total _
                                         + CONCEPTOS("DIASMR").Total + CONCEPTOS("DIASTR").Total + CONCEPTOS("DIASOR").Total + _
                                               CONCEPTOS("DIASPR").Total + CONCEPTOS("DIASRR").Total + CONCEPTOS("DIASSR").Total
            Else
                ' Any DAUSR value of 7 or more, and any DAUSR at all when PagoVigencia is not
                ' "NO", ends up as exactly 7.
                CONCEPTOS("DAUSR").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_R_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets DAUS from Cap1 when Cap1 is nonzero or the concept is marked captured. Otherwise it
    ''' takes the worker's DiasAusentismo, so a nonzero Cap1 overrides the worker value even without
    ''' the captured flag.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR

                Dim CONCEPTOS = mCONCEPTOS
                If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado = True Then
                    CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
                Else
                    CONCEPTOS("DAUS").Total = .DiasAusentismo 'DIAS DE AUSENTISMO EN EL PERIODO
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls in the period, with both ends
    ''' included, and stores that count in DPE. Each matching row counts as one, whatever it holds.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                Dim rows As Integer
                Dim CONCEPTOS = mCONCEPTOS
                Dim dtsAUSENTISMOS As DataTable
                Dim dtrAUSENTISMOS() As DataRow
                Dim PERIODO = mPERIODO
                Dim criterio As String
                dtsAUSENTISMOS = .GetAusentismos
                ' With no absence table, rows keeps its default of 0, so DPE is still written, as
                ' 0.
                If Not dtsAUSENTISMOS Is Nothing Then


                    ' DataTable.Select expressions take date literals between # signs, which is
                    ' why both period bounds are formatted month first.
                    criterio = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    dtrAUSENTISMOS = dtsAUSENTISMOS.Select(criterio)
                    rows = dtrAUSENTISMOS.Length
                End If

                CONCEPTOS("DPE").Total = rows
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same 'PE' count over the same period bounds, but writes the result to DPER, so
    ''' DPE and DPER always get the same count from the same table.
    ''' </summary>
    Public Function c_DPE_R_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                Dim rows As Integer
                Dim CONCEPTOS = mCONCEPTOS
                Dim dtsAUSENTISMOS As DataTable
                Dim dtrAUSENTISMOS() As DataRow
                Dim PERIODO = mPERIODO
                Dim criterio As String
                dtsAUSENTISMOS = .GetAusentismos
                If Not dtsAUSENTISMOS Is Nothing Then


                    criterio = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    dtrAUSENTISMOS = dtsAUSENTISMOS.Select(criterio)
                    rows = dtrAUSENTISMOS.Length
                End If

                CONCEPTOS("DPER").Total = rows
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_R_DiasPermisoEspecial : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC, with no captured value able to override it.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim CONCEPTOS = mCONCEPTOS
            CONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso 'DIAS DE DESCANSO EN EL PERIODO
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the DAUS rule: a nonzero Cap1 or the captured flag selects Cap1, and otherwise the
    ''' worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado = True Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad 'DIAS DE INCAPACIDAD EN EL PERIODO
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds PIMSP as the sum of eight parts, each a daily base times a day count times a
    ''' percentage rate. It also stores two of those parts on their own in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS

            Dim enfermedad_pendiente As Double
            Dim riesgos_pdp As Double
            Dim imss_invalidez_retiro_pdp As Double
            Dim imss_cesantia_vejez_pdp As Double
            Dim imss_retiro As Double
            Dim imss_suma_vida As Double
            Dim dtrow_global As DataRow
            Dim dtrows_global() As DataRow


            Dim enfermedad_maternidad As Double
            Dim invalidez_vida As Double
            Dim riesgos_trabajo As Double
            Dim enfermedad_pre As Double
            Dim enfermedad_pre1 As Double

            Dim daus As Integer
            Dim dinca As Integer

            Dim IMSS As Double
            Dim IMSS1 As Double
            Dim IMSS2 As Double
            Dim IMSS3 As Double
            Dim IMSS4 As Double
            Dim IMSS5 As Double
            Dim IMSS61 As Double
            Dim IMSS7 As Double
            Dim O4 As Double

            Dim salarioMinimo As Double
            Dim LimiteSalarial As Double
            Dim limite As Double


            ' Both thresholds scale the same parameter, so a SalarioMinimoDf of 100 gives
            ' LimiteSalarial = 2500 and limite = 300.
            salarioMinimo = gPARAMS02.SalarioMinimoDf
            LimiteSalarial = salarioMinimo * 25
            limite = salarioMinimo * 3


            ' Takes the rates from the row with the latest FECHA not after the period start. If no
            ' row matches, every rate stays 0 and so does each part that uses one.
            dtrows_global = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' The first seven columns are assigned without a DBNull check, so a null there raises
            ' an exception that ends the method at the message box. The last three columns fall
            ' back to 0 instead. Each variable takes the column named on its own line, which is
            ' what the formulas below use.
            If dtrows_global.Length > 0 Then
                dtrow_global = dtrows_global(0)
                enfermedad_maternidad = dtrow_global("cfp")
                enfermedad_pre = dtrow_global("cpp")
                enfermedad_pre1 = dtrow_global("pdp")
                invalidez_vida = dtrow_global("crpp")
                riesgos_trabajo = dtrow_global("ivp")
                enfermedad_pendiente = dtrow_global("guard")
                imss_retiro = dtrow_global("ivst")
                imss_suma_vida = IIf(Not IsDBNull(dtrow_global("retiro")), dtrow_global("retiro"), 0)
                imss_invalidez_retiro_pdp = IIf(Not IsDBNull(dtrow_global("cvp")), dtrow_global("cvp"), 0)
                imss_cesantia_vejez_pdp = IIf(Not IsDBNull(dtrow_global("APINF")), dtrow_global("APINF"), 0)
            End If

            ' Integer variables round these totals, so a DAUS of 3.4998 left by the SEPD scaling
            ' counts as 3 days here.
            daus = CONCEPTOS("DAUS").Total
            dinca = CONCEPTOS("DINCAP").Total

            ' The job-risk rate comes from the first employer row for this worker's key. With no
            ' such row the rate is 0, and so is the part that uses it.
            dtrows_global = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dtrows_global.Length > 0 Then
                dtrow_global = dtrows_global(0)
                riesgos_pdp = dtrow_global("RIESGO_TRABAJO")

            Else
                riesgos_pdp = 0
            End If


            'IMSS 
            IMSS = salarioMinimo * (PERIODO.Dias - dinca) * (enfermedad_maternidad / 100)
            'IMSS1
            If mTRABAJADOR.SueldoIntegrado > limite Then
                ' Only the part of SueldoIntegrado above limite is charged here. For example, 500
                ' against a limite of 300, over 15 days at rate 1.1, gives 200 × 15 × 0.011 = 33.
                IMSS1 = ((mTRABAJADOR.SueldoIntegrado - limite) * (PERIODO.Dias - dinca) * (enfermedad_pre / 100))
            Else
                IMSS1 = 0
            End If
            'IMSS2
            IMSS2 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - dinca) * (enfermedad_pre1 / 100)
            'IMSS3
            IMSS3 = (mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - dinca) * (invalidez_vida / 100))

            'IMSS4
            IMSS4 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (dinca + daus)) * (riesgos_pdp / 100)
            'IMSS5
            If mTRABAJADOR.SueldoIntegrado >= LimiteSalarial Then
                ' At or above LimiteSalarial, the base is salarioMinimo times the rate read from
                ' column "ivst", not the worker's SueldoIntegrado. The other parts use days minus
                ' incapacity and absence, while the first four subtract incapacity only.
                IMSS5 = salarioMinimo * imss_retiro * (PERIODO.Dias - (dinca + daus)) * (riesgos_trabajo / 100)
            Else
                IMSS5 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (dinca + daus)) * (riesgos_trabajo / 100)
            End If
            'IMSS6
            IMSS61 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (dinca + daus)) * (enfermedad_pendiente / 100)
            'IMSS7
            If mTRABAJADOR.SueldoIntegrado >= LimiteSalarial Then
                ' The same cap applies here, with the same base chosen by the same comparison.
                IMSS7 = salarioMinimo * imss_retiro * (PERIODO.Dias - (dinca + daus)) * (imss_invalidez_retiro_pdp / 100)
                ' O4 counts DNOM plus DPEND days instead of the period's days.
                O4 = salarioMinimo * imss_retiro * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (imss_cesantia_vejez_pdp / 100)
            Else
                ' Below the cap the base is SueldoIntegrado. For example, 400 over 10 days at rate
                ' 2 gives 80.
                IMSS7 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (dinca + daus)) * (imss_invalidez_retiro_pdp / 100)
                O4 = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (imss_cesantia_vejez_pdp / 100)
            End If

            ' Negative day counts, such as more incapacity and absence days than the period has,
            ' would make a part negative. Each of these eight parts is raised to 0 before anything
            ' is stored.
            IMSS5 = IIf(IMSS5 <= 0, 0, IMSS5)
            IMSS7 = IIf(IMSS7 <= 0, 0, IMSS7)
            IMSS = IIf(IMSS <= 0, 0, IMSS)
            IMSS1 = IIf(IMSS1 <= 0, 0, IMSS1)
            IMSS2 = IIf(IMSS2 <= 0, 0, IMSS2)
            IMSS3 = IIf(IMSS3 <= 0, 0, IMSS3)
            IMSS4 = IIf(IMSS4 <= 0, 0, IMSS4)
            IMSS61 = IIf(IMSS61 <= 0, 0, IMSS61)


            ' PROIV and PROCV hold the clamped IMSS5 and IMSS7, and PIMSP adds those same two
            ' values to the other six parts.
            CONCEPTOS("PROIV").Total = IMSS5
            CONCEPTOS("PROCV").Total = IMSS7

            CONCEPTOS("PIMSP").Total = IMSS + IMSS1 + IMSS2 + IMSS3 + IMSS4 + IMSS5 + IMSS61 + IMSS7

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
