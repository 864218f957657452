' Computes a worker's day counts and tax totals for one payroll period, writing each result into
' named entries of the shared concept collection. The day methods count absence or vacation rows
' in DataTables inside a date window. That window comes from either the period's cut dates or its
' own dates, and starts at the worker's last movement date when that date falls inside it. A value
' flagged as captured (Capturado, held in Cap1) replaces the computed one. Several methods read
' Totals that others here write, so results depend on call order: DVIG and DNOM read the vacation
' and absence concepts, DNOM adds SEPD, SEPD derives from DVIG, EX49 copies 49, EXEN includes 49,
' and EXDED/EXNDE split EXEN. Every method catches any exception and shows it in a message box
' with its own name, keeping whatever it had already written.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms.Application
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS

Imports LORVAVEX.ESPIRIT.CALCULO.COMUN

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Only when PagoVigencia is "NO" does this set DAUS to the sum of the five absence concepts
    ''' DIASF, DIASO, DIASP, DIASR and DIASS, for both Cap1 and Total. With any other setting it
    ''' writes nothing. Results go into the collection, and the function returns no value.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mTotal As Integer = 0
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' "A" selects the period's cut dates, and any other value uses the period's own
                ' start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = periodo.FechaCorteInicial
                    FechaFinal = periodo.FechaCorteFinal
                Else
                    FechaInicial = periodo.FechaInicial
                    FechaFinal = periodo.FechaFinal
                End If
                ' For example, with a window of 01/01 to 15/01 and a last movement on 08/01, the
                ' window becomes 08/01 to 15/01. A last movement outside the window leaves it
                ' unchanged.
                If (trabajador.FechaUltimoMov >= FechaInicial) And (trabajador.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = trabajador.FechaUltimoMov
                End If

                ' The Cap1 sum is built from the parts' Cap1 values, in parallel with the Total
                ' sum. For example, DIASF 1 and DIASO 2 with the rest at 0 give DAUS 3 in both
                ' fields.
                conceptos("DAUS").Cap1 = conceptos("DIASF").Cap1 + conceptos("DIASO").Cap1 + conceptos("DIASP").Cap1 + conceptos("DIASR").Cap1 + conceptos("DIASS").Cap1
                conceptos("DAUS").Total = conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DPE wins. Otherwise this counts the rows in the worker's own absence table whose
    ''' type is 'PE' and whose date lies within the period's start and end. There is no cut-date
    ''' choice and no last-movement adjustment here. Each matching row counts as one day.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mTotal As Integer = 0
            If conceptos("DPE").Capturado Then
                conceptos("DPE").Total = conceptos("DPE").Cap1
            Else


                Dim dtAUSENTISMOSc As DataTable = trabajador.GetAusentismos

                ' When the worker has no absence table, mTotal stays 0, and DPE is still written
                ' as 0.
                If Not dtAUSENTISMOSc Is Nothing Then
                    Dim filtro As String
                    ' The # delimiters make DataTable.Select read the bounds as date literals,
                    ' which use month/day/year order; that is why the format here is MM/dd/yyyy.
                    filtro = "(fecha_ausentismo>=#" & Format((periodo.FechaInicial), "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format((periodo.FechaFinal), "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    Dim RowsInCurrent() As DataRow = dtAUSENTISMOSc.Select(filtro)
                    mTotal = RowsInCurrent.Length
                End If
                conceptos("DPE").Total = mTotal
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DIASC wins. Otherwise, and only when PagoVigencia is "NO", this counts this
    ''' worker's rows of type 'C' within the window. When the setting is "SI" and nothing was
    ''' captured, DIASC keeps whatever Total it already had.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mTotal As Integer = 0
            If conceptos("DIASC").Capturado Then
                conceptos("DIASC").Total = conceptos("DIASC").Cap1
            Else


                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date


                    ' This is the same window choice as in DAUS: "A" means cut dates, and anything
                    ' else means the period's own dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = periodo.FechaCorteInicial
                        FechaFinal = periodo.FechaCorteFinal
                    Else
                        FechaInicial = periodo.FechaInicial
                        FechaFinal = periodo.FechaFinal
                    End If
                    If (trabajador.FechaUltimoMov >= FechaInicial) And (trabajador.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = trabajador.FechaUltimoMov
                    End If


                    Dim filtro As String
                    ' The bounds are quoted text in dd/MM/yyyy form, unlike the # date literals
                    ' used for DPE. Each matching row counts as one day.
                    filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"

                    ' The global absence table is shared and holds rows for many workers, so the
                    ' filter narrows it by the trimmed worker key in cve146.
                    Dim RowsInCurrent() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(filtro)
                    mTotal = RowsInCurrent.Length()
                    conceptos("DIASC").Total = mTotal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This works like DIASC, but it counts rows of type 'D' into DDESC. It has the same capture
    ''' override, applies only when PagoVigencia is "NO", and uses the same window.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mTotal As Integer = 0
            If conceptos("DDESC").Capturado Then
                conceptos("DDESC").Total = conceptos("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = periodo.FechaCorteInicial
                        FechaFinal = periodo.FechaCorteFinal
                    Else
                        FechaInicial = periodo.FechaInicial
                        FechaFinal = periodo.FechaFinal
                    End If
                    If (trabajador.FechaUltimoMov >= FechaInicial) And (trabajador.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = trabajador.FechaUltimoMov
                    End If


                    Dim filtro As String
                    filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"

                    Dim RowsInCurrent() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(filtro)
                    mTotal = RowsInCurrent.Length()
                    conceptos("DDESC").Total = mTotal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This works like DIASC, but it counts rows of type 'X' into DIASX, under the same capture and
    ''' PagoVigencia rules.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mTotal As Integer = 0
            If conceptos("DIASX").Capturado Then
                conceptos("DIASX").Total = conceptos("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = periodo.FechaCorteInicial
                        FechaFinal = periodo.FechaCorteFinal
                    Else
                        FechaInicial = periodo.FechaInicial
                        FechaFinal = periodo.FechaFinal
                    End If
                    If (trabajador.FechaUltimoMov >= FechaInicial) And (trabajador.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = trabajador.FechaUltimoMov
                    End If


                    Dim filtro As String
                    filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"

                    Dim RowsInCurrent() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(filtro)
                    mTotal = RowsInCurrent.Length()
                    conceptos("DIASX").Total = mTotal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the absence counts, this runs whatever PagoVigencia is. It takes its window from
    ''' TipoCorteVacaciones rather than from the absence cut setting, and it counts 'V' rows for
    ''' this worker in the global vacation table.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim mTotal As Integer = 0
            If conceptos("DVAC").Capturado Then
                conceptos("DVAC").Total = conceptos("DVAC").Cap1
            Else
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = periodo.FechaCorteInicial
                    FechaFinal = periodo.FechaCorteFinal
                Else
                    FechaInicial = periodo.FechaInicial
                    FechaFinal = periodo.FechaFinal
                End If
                ' The window moves forward to the last movement date just as in the absence
                ' methods, so vacation days before that date are not counted.
                If (trabajador.FechaUltimoMov >= FechaInicial) And (trabajador.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = trabajador.FechaUltimoMov
                End If

                Dim filtro As String
                filtro = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                Dim RowsInCurrent() As DataRow = MOD_TABLAS.gdtVACACIONES.Select(filtro)
                mTotal = RowsInCurrent.Length()
                conceptos("DVAC").Total = mTotal
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured DVIG wins. Otherwise DVIG is the worker's DiasTrabajados minus the paid-absence
    ''' days. In "NO" mode it is overridden for categories starting with Q, and it is clamped at
    ''' zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trabajador As CLS_TRABAJADORc

        Dim Vacaciones As Double = 0
        Dim DiasNoTrabajados As Double = 0
        Dim periodo As CLS_PERIODO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            trabajador = mTRABAJADOR
            periodo = mPERIODO
            conceptos = mCONCEPTOS
            If conceptos("DVIG").Capturado Then
                conceptos("DVIG").Total = conceptos("DVIG").Cap1

            Else
                ' Vacation, paid-leave (DIASC) and DPXP days are grouped here, and all of them
                ' reduce the days in force.
                Vacaciones = conceptos("DVAC").Total + conceptos("DIASC").Total + conceptos("DPXP").Total
                DiasNoTrabajados = conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total

                ' For example, 15 worked days with DVAC 2, DIASC 1 and DPXP 0 give DVIG 12.
                conceptos("DVIG").Total = trabajador.DiasTrabajados - Vacaciones

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Mid takes the first character of the category. When absence days reach 15,
                    ' DVIG is set to 15 in place of the subtraction result. For example,
                    ' DiasNoTrabajados of 16 gives DVIG 15.
                    If Mid(periodo.Categoria, 1, 1) = "Q" And DiasNoTrabajados >= 15 Then
                        conceptos("DVIG").Total = 15
                    End If
                End If
                ' A negative result, such as 3 worked days against 5 vacation days, becomes 0.
                If conceptos("DVIG").Total < 0 Then conceptos("DVIG").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There are three paths. A captured DNOM is copied into both DNOM and DVIG. Otherwise a
    ''' captured DVIG supplies DNOM. Otherwise DNOM is computed, with a branch for each PagoVigencia
    ''' setting. The clamp at the end applies to every path.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trabajador As CLS_TRABAJADORc
        Dim Vacaciones As Double = 0
        Dim Incapacidades As Double = 0
        Dim DiasNoTrabajados As Double = 0
        Dim DiasTrabajados As Double = 0
        Dim periodo As CLS_PERIODO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            trabajador = mTRABAJADOR
            periodo = mPERIODO
            conceptos = mCONCEPTOS
            If conceptos("DNOM").Capturado Then
                conceptos("DNOM").Total = conceptos("DNOM").Cap1
                ' Overriding DVIG as well keeps the two day concepts in agreement when DNOM was
                ' entered by hand.
                conceptos("DVIG").Total = conceptos("DNOM").Cap1
            Else
                If conceptos("DVIG").Capturado Then
                    conceptos("DNOM").Total = conceptos("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then

                        ' Vacaciones and Incapacidades are still 0 at this point, so DNOM comes
                        ' out as DiasTrabajados minus DVAC plus SEPD. For example, 15 days, DVAC 3
                        ' and SEPD 2 give 14.
                        conceptos("DNOM").Total = trabajador.DiasTrabajados - conceptos("DVAC").Total
                        DiasTrabajados = conceptos("DNOM").Total
                        conceptos("DNOM").Total = (DiasTrabajados - (Vacaciones + Incapacidades)) + conceptos("SEPD").Total

                    Else
                        ' In this path the SEPD days are added before anything is subtracted.
                        DiasTrabajados = trabajador.DiasTrabajados + conceptos("SEPD").Total

                        Vacaciones = conceptos("DVAC").Total + conceptos("DIASC").Total
                        DiasNoTrabajados = conceptos("DIASF").Total + conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total

                        conceptos("DNOM").Total = DiasTrabajados - Vacaciones
                        If conceptos("DNOM").Total < 0 Then conceptos("DNOM").Total = 0

                        ' Copying each absence Total into its Cap1 makes the DAUS Cap1 sum below
                        ' equal the Total sum.
                        conceptos("DIASF").Cap1 = conceptos("DIASF").Total
                        conceptos("DINCAP").Cap1 = conceptos("DINCAP").Total
                        conceptos("DIASM").Cap1 = conceptos("DIASM").Total
                        conceptos("DIAST").Cap1 = conceptos("DIAST").Total
                        conceptos("DIASO").Cap1 = conceptos("DIASO").Total
                        conceptos("DIASP").Cap1 = conceptos("DIASP").Total
                        conceptos("DIASR").Cap1 = conceptos("DIASR").Total
                        conceptos("DIASS").Cap1 = conceptos("DIASS").Total

                        ' This DAUS sum also includes DINCAP, DIASM and DIAST, and it overwrites
                        ' whatever DAUS held before, including the five-part sum from the DAUS
                        ' method.
                        conceptos("DAUS").Cap1 = conceptos("DINCAP").Cap1 + conceptos("DIASM").Cap1 + conceptos("DIAST").Cap1 + conceptos("DIASF").Cap1 + conceptos("DIASO").Cap1 + conceptos("DIASP").Cap1 + conceptos("DIASR").Cap1 + conceptos("DIASS").Cap1
                        conceptos("DAUS").Total = conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total + conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total

                        ' For example, 15 worked days plus SEPD 2 is 17. Subtracting DVAC 1 and
                        ' DIASC 1 gives 15, and subtracting DAUS 3 gives DNOM 12.
                        conceptos("DNOM").Total = conceptos("DNOM").Total - conceptos("DAUS").Total

                    End If
                End If
            End If

            ' This clamp runs after every path, so a negative captured DNOM is also raised to 0.
            If conceptos("DNOM").Total < 0 Then conceptos("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured SEPD wins. Otherwise SEPD is one sixth of DVIG. In "NO" mode the absence and
    ''' leave day counts are then scaled by the worker's FACTOR_SD and DAUS is re-summed, even when
    ''' SEPD was captured.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trabajador As CLS_TRABAJADORc
        Dim Septimos
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim Efectivo As Integer = 0

        Try
            trabajador = mTRABAJADOR
            periodo = mPERIODO
            conceptos = mCONCEPTOS


            If conceptos("SEPD").Capturado Then
                conceptos("SEPD").Total = conceptos("SEPD").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Septimos = conceptos("DNOM").Total / 6
                Else
                    Septimos = conceptos("DVIG").Total / 6
                End If
                ' In both modes Cap1 and Total come from DVIG, whatever Septimos held. For
                ' example, DVIG 12 gives SEPD 2.
                conceptos("SEPD").Cap1 = conceptos("DVIG").Total / 6
                conceptos("SEPD").Total = conceptos("DVIG").Total / 6

            End If
            ' Each count of at least 1 is multiplied by FACTOR_SD, and any count below 1,
            ' including fractions and negatives, becomes 0. For example, DIASF 2 with a factor of
            ' 1.5 becomes 3, and 0.5 becomes 0.
            If gPARAMS02.PagoVigencia = "NO" Then


                conceptos("DIASF").Total = IIf(conceptos("DIASF").Total >= 1, conceptos("DIASF").Total * trabajador.FACTOR_SD, 0)
                conceptos("DIASO").Total = IIf(conceptos("DIASO").Total >= 1, conceptos("DIASO").Total * trabajador.FACTOR_SD, 0)
                conceptos("DIASP").Total = IIf(conceptos("DIASP").Total >= 1, conceptos("DIASP").Total * trabajador.FACTOR_SD, 0)
                conceptos("DIASR").Total = IIf(conceptos("DIASR").Total >= 1, conceptos("DIASR").Total * trabajador.FACTOR_SD, 0)
                conceptos("DIASS").Total = IIf(conceptos("DIASS").Total >= 1, conceptos("DIASS").Total * trabajador.FACTOR_SD, 0)
                conceptos("DIASC").Total = IIf(conceptos("DIASC").Total >= 1, conceptos("DIASC").Total * trabajador.FACTOR_SD, 0)

                conceptos("DDESC").Total = IIf(conceptos("DDESC").Total >= 1, conceptos("DDESC").Total * trabajador.FACTOR_SD, 0)
                conceptos("DIASX").Total = IIf(conceptos("DIASX").Total >= 1, conceptos("DIASX").Total * trabajador.FACTOR_SD, 0)
                conceptos("DVAC").Total = IIf(conceptos("DVAC").Total >= 1, conceptos("DVAC").Total * trabajador.FACTOR_SD, 0)

                ' DAUS is re-summed from the scaled values. DINCAP, DIASM and DIAST enter unscaled
                ' because nothing above scales them.
                conceptos("DAUS").Total = conceptos("DIASF").Total + conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This adds the Totals of the perception concepts listed in the ConceptosPrevisionSocial
    ''' setting into concept 49, then copies the result to EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO

            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas, to match the comma-wrapped list, prevents partial
                ' matches such as key 1 inside entry 10.
                Dim ConceptoFormula As String = "," & mConcepto.Clave.Trim & ","
                ' InStr returns the match position, and And is bitwise here. True converts to -1,
                ' so the position survives only when the type is "P", while False turns it into 0.
                ' The key and the list are wrapped in commas, so a key matches only as a whole
                ' entry: key 10 is found in "5,10", key 0 is not.
                If CBool(InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", ConceptoFormula) And mConcepto.TipoConcepto.Trim = "P") Then
                    ' Each match is added to the Total that concept 49 holds on entry, not to a
                    ' fresh zero.
                    conceptos("49").Total += mConcepto.Total
                End If
            Next

            ' EX49 mirrors the full social-welfare amount after the loop.
            conceptos("EX49").Total = conceptos("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This sums the Exento of every perception with a non-zero Total, plus the Exento of concept
    ''' 49 whatever its type or total. The sum starts from 0 and replaces EXEN. EXEN therefore
    ''' reflects concept 49 only as it stands when this runs.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Exentos As Double
        Try
            Exentos = 0
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                If (mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0) Or (mConcepto.Clave.Trim = "49") Then
                    Exentos = Exentos + mConcepto.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = Exentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This runs only when FactorSubcidio is non-zero; otherwise EXDED and EXNDE keep their
    ''' previous values. It reads EXEN, so it depends on the exempt total being computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS

            If gPARAMS02.FactorSubcidio <> 0 Then 'Si en PARAMETROS_02 esta activada la regla para calcular exentos por subcidio
                Dim mDeducible As Double
                Dim mFactor As Double
                Dim mNoDeducible As Double

                ' FactorSubcidio is a percentage. For example, EXEN 1000 with a factor of 30 gives
                ' EXDED 300 and EXNDE 700, and the two parts always add back to EXEN.
                mFactor = gPARAMS02.FactorSubcidio / 100
                mDeducible = conceptos("EXEN").Total * mFactor
                mNoDeducible = conceptos("EXEN").Total - mDeducible
                conceptos("EXDED").Total = mDeducible
                conceptos("EXNDE").Total = mNoDeducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This sums the Gravado amounts of all concepts into PGR1, PGR2 and PGR3 according to each
    ''' concept's Reglamento value.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Pgr1 As Double = 0
        Dim Pgr2 As Double = 0
        Dim Pgr3 As Double = 0
        Try
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Only the values 80, 86 and 79 are collected, into PGR1, PGR2 and PGR3 in that
                ' order. Other values contribute nothing. Each bucket starts at 0, so the three
                ' Totals are replaced rather than accumulated.
                Select Case mConcepto.Reglamento
                    Case 80
                        Pgr1 += mConcepto.Gravado
                    Case 86
                        Pgr2 += mConcepto.Gravado
                    Case 79
                        Pgr3 += mConcepto.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = Pgr1
            mCONCEPTOS("PGR2").Total = Pgr2
            mCONCEPTOS("PGR3").Total = Pgr3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


End Class
