' Computes one worker's payroll day counts and provisions for one period, storing each result in
' the Total, and sometimes the Cap1, of an entry in the shared concept collection keyed by codes
' such as "DNOM", "DVIG" or "DAUS". Each method takes the worker, the period and that collection,
' reads totals that other methods have already stored, and overwrites its own entries; none sets a
' return value. Later results depend on earlier ones: DVIG and SEPD feed DNOM, DNOM and DPEND feed
' the provisions, and DAUS and DINCAP feed the social-security provision. The run order therefore
' decides the figures. Every method catches its own exceptions, shows the message in a box and
' carries on, so entries written before the failure keep their new values.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Chooses days of payroll in order of precedence: a captured DNOM, then a captured DVIG, then
    ''' a figure computed from worked days according to gPARAMS02.PagoVigencia. Inside the innermost
    ''' With, every .Item refers to mCONCEPTOS.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Total_Dias As Double = 0
        Dim Inas_Just As Double = 0
        Dim Inas_Injust As Double = 0
        Dim Dias_Reales As Double = 0

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured DNOM overrides every calculation, and its Cap1 is also copied
                        ' into DVIG's Total so the two agree.
                        If mCONCEPTOS("DNOM").Capturado Then

                            .Item("DNOM").Total = .Item("DNOM").Cap1 'Dias De Nomina
                            .Item("DVIG").Total = .Item("DNOM").Cap1

                        Else

                            ' The DVIG Total is taken as stored; c_DVIG_DiasTrabajados sets it
                            ' from Cap1 if that method has already run.
                            If mCONCEPTOS("DVIG").Capturado Then
                                .Item("DNOM").Total = .Item("DVIG").Total
                            Else

                                If gPARAMS02.PagoVigencia = "SI" Then

                                    .Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    Dias_Reales = .Item("DNOM").Total

                                    ' Inas_Just and Inas_Injust are still 0 in this branch, so the
                                    ' result is DiasTrabajados - DVAC + SEPD: 15 worked days, 2 of
                                    ' vacation and a SEPD of 2.5 give 15.5.
                                    .Item("DNOM").Total = Dias_Reales - (Inas_Just + Inas_Injust) + .Item("SEPD").Total

                                Else

                                    'Defino Dias Reales
                                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                    Dias_Reales = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total

                                    'Defino dias de vacaciones y dias de Inasistencia Injustificada
                                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                                    Inas_Just = (.Item("DVAC").Total + .Item("DIASC").Total)
                                    Inas_Injust = (.Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total)

                                    ' Vacation and DIASC days come off first. Example: 15 worked
                                    ' days + 2.5 SEPD - 3 DVAC = 14.5.
                                    .Item("DNOM").Total = Dias_Reales - Inas_Just

                                    ' This clamp runs before DAUS is subtracted, so the later
                                    ' subtraction can still go below zero; the clamp after the If
                                    ' handles that case.
                                    If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0


                                    ' Each absence concept's Cap1 is set to match its Total, and
                                    ' DAUS gets their eight-way sum in both fields. Because
                                    ' DAUS.Cap1 becomes nonzero, a later call to
                                    ' c_DAUS_DiasAusentismos takes this sum instead of the
                                    ' worker's own figure.
                                    .Item("DIASF").Cap1 = .Item("DIASF").Total
                                    .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                                    .Item("DIASM").Cap1 = .Item("DIASM").Total
                                    .Item("DIAST").Cap1 = .Item("DIAST").Total
                                    .Item("DIASO").Cap1 = .Item("DIASO").Total
                                    .Item("DIASP").Cap1 = .Item("DIASP").Total
                                    .Item("DIASR").Cap1 = .Item("DIASR").Total
                                    .Item("DIASS").Cap1 = .Item("DIASS").Total
                                    .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                                    .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                                    'Capturar Falt
                                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                                    ' Continuing the example, DIASF 1 and DINCAP 2 make DAUS 3, so
                                    ' DNOM becomes 14.5 - 3 = 11.5.
                                    .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                                End If


                            End If


                        End If
                        ' The clamp applies on every path, including a captured DNOM, so a
                        ' negative Cap1 is stored here as 0 while the copy in DVIG keeps the
                        ' negative value.
                        If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
                    End With

                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Adds the totals of "P"-type concepts named in gPARAMS02.ConceptosPrevisionSocial into
    ''' concept "49" and mirrors the sum into "EX49". The sum goes onto whatever "49" already holds,
    ''' because nothing here resets it first.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim buscar As String
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim quincena As Integer = .Item("DNOM").Total + .Item("DPEND").Total
                        Dim Salario_Minimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim liquido As Double = (Salario_Minimo * quincena)

                        liquido = Fix(CDec(liquido))

                        ' The scan reads whatever totals the other concepts hold at this moment,
                        ' so any listed concept computed after this call is missed.
                        For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                            buscar = mCONCEPTO.Clave.Trim & ","

                            ' Under Option Strict Off, InStr's position is And-ed bitwise with the
                            ' Boolean as -1 or 0, so the test is true only when the key is found
                            ' and the concept type is "P". The comma appended to buscar stops a
                            ' key from matching a longer key that starts with it, as "4," against
                            ' "49,", and the comma put before both stops it matching a longer key
                            ' that ends with it, as ",4," against ",14,".
                            If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & buscar) And mCONCEPTO.TipoConcepto.Trim = "P" Then
                                .Item("49").Total += mCONCEPTO.Total
                            End If

                        Next
                        ' EX49 gets the full accumulated "49" total.
                        .Item("EX49").Total = .Item("49").Total

                    End With

                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)

        End Try

    End Function



    ''' <summary>
    ''' Sets the vacation days. A captured DVAC with a nonzero Cap1 wins. A captured DVAC whose Cap1
    ''' is 0 leaves the Total untouched, as does an uncaptured one when the worker's DiasVacaciones
    ''' is 0 or less. The last four parameters are not read.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS

                        Dim diasVacaciones As Integer = 0

                        If .Item("DVAC").Capturado Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If

                        Else
                            diasVacaciones = mTRABAJADOR.DiasVacaciones
                            If diasVacaciones > 0 Then
                                .Item("DVAC").Total = diasVacaciones
                            End If

                        End If


                    End With

                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Sets the days in force. A captured DVIG takes Cap1. Otherwise the value is DiasTrabajados
    ''' minus DVAC, DIASC and DPXP: 15 worked days with 2 of vacation give 13.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim D_V_A As Double = 0
        Dim D_F As Double = 0

        Try

            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS

                        If .Item("DVIG").Capturado Then

                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else

                            D_V_A = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                            D_F = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - D_V_A

                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' Only the first character of Categoria is checked. D_F counts
                                ' DIASF, DIASO, DIASP, DIASR and DIASS but not DINCAP, DIASM or
                                ' DIAST, so 15 of those five alone force DVIG to 15 whatever the
                                ' subtraction gave.
                                If Microsoft.VisualBasic.Mid(mPERIODO.Categoria, 1, 1) = "Q" And D_F >= 15 Then

                                    .Item("DVIG").Total = 15 'Ya que aqui no tiene pago de vigencia en dias de falta y tiene menos


                                End If

                            End If

                            ' The clamp comes after the override, so a forced 15 is never
                            ' affected, while a subtraction such as 15 - 17 becomes 0.
                            If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0


                        End If

                    End With


                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Derives the seventh-day figure from DNOM and DVIG. The DVIG-based Total is the value
    ''' c_DNOM_DiasDeNomina adds back, so the two methods read each other's previous results
    ''' depending on which runs first.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim base_quincena As Integer = 0

        Try

            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS

                        Dim sepd_Anterior As Double

                        If gPARAMS02.PagoVigencia = "NO" Then
                            sepd_Anterior = (.Item("DNOM").Total / 6)
                        Else
                            sepd_Anterior = (.Item("DVIG").Total / 6)
                        End If

                        ' Cap1 and Total use different bases: DNOM 12 and DVIG 15 give Cap1 2 and
                        ' Total 2.5.
                        .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                        .Item("SEPD").Total = (.Item("DVIG").Total / 6)

                        ' Seven-day periods get no SEPD in either field, whatever the division
                        ' gave.
                        If mPERIODO.Dias = 7 Then
                            .Item("SEPD").Cap1 = 0
                            .Item("SEPD").Total = 0
                        End If

                        ' With "NO" this overwrites DAUS, so any DAUS set earlier is lost. With any
                        ' other value DAUS is left as stored.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        End If

                    End With

                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Uses DAUS.Cap1 when it is nonzero or the concept is captured, otherwise the worker's
    ''' DiasAusentismo. Because Or does not short-circuit, both conditions are always evaluated. A
    ''' later c_SEPD_SeptimoDia with "NO", or the calculated branch of c_DNOM_DiasDeNomina,
    ''' overwrites the Total set here.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If (.Item("DAUS").Cap1 <> 0) Or (.Item("DAUS").Capturado) Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If

                End With

            End With

        Catch ex As Exception

            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Counts special-permission absences inside the period from the worker's absence table and
    ''' stores the count in DPE.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dtAusentismos As DataTable
        Dim total As Integer
        Dim drAusentismos() As DataRow
        Dim filter As String

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' When GetAusentismos gives Nothing, total keeps its Integer default of 0, so
                    ' DPE is set to 0 rather than left unchanged.
                    dtAusentismos = mTRABAJADOR.GetAusentismos()

                    If dtAusentismos IsNot Nothing Then
                        ' The # delimiters make these date literals in the DataTable expression,
                        ' and both ends of the range are inclusive.
                        filter = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") _
                                    & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") _
                                        & "#) AND (tipo_ausentismo IN ('PE'))"

                        drAusentismos = dtAusentismos.Select(filter)

                        ' Each matching row adds one day. Rows are not grouped by date, so two
                        ' 'PE' rows on the same day count as 2.
                        total = drAusentismos.Length
                    End If

                    .Item("DPE").Total = total

                End With

            End With
        Catch ex As Exception

            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC without checking for a captured value.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With

        Catch ex As Exception

            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses DINCAP.Cap1 when it is nonzero or the concept is captured, otherwise the worker's
    ''' DiasIncapacidad. This follows the same rule as c_DAUS_DiasAusentismos.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If (.Item("DINCAP").Cap1 <> 0) Or (.Item("DINCAP").Capturado) Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If

            End With
        Catch ex As Exception

            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Builds a social-security provision from the newest rate row in dbPORCIMSS, the worker's
    ''' employer-registration risk rate and the day counts. It stores two parts in PROIV and PROCV
    ''' and the eight-term sum in PIMSP.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim ISSSAI As Double
        Dim RPAI As Double
        Dim GMP As Double
        Dim FCP As Double
        Dim FCPE As Double
        Dim RTP As Double
        Dim NDSP As Double
        Dim ISST As Double
        Dim ISSSSI As Double
        Dim DiasMes As Integer
        Dim mdRegPatronal As DataRow
        Dim VariableTipoTrabajador As Integer = 0
        Dim SalarioBase As Double
        Dim DiasVacaciones As Double

        Dim salmin As Double
        Dim salarioTabla As Double


        Dim IMSS As Double
        Dim Riesgo_trabajo As Double
        Dim dr As DataRow()
        Dim STOTAL As Double
        Dim _P As Double
        Dim rt As Double
        Dim reg_patronal As DataRow()
        Dim _SM1 As Double
        Dim _SM3 As Double
        Dim _GMP As Double

        Try

            Dim mdatosAusentismos As DataRow
            Dim DiasAusentismos As Integer
            Dim DiasFaltas As Integer


            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR

                        ' _SM1 is the base minimum from gPARAMS02. Multiples of 3 and 25 of it act
                        ' as thresholds: with _SM1 100, _SM3 is 300 and _GMP is 2500.
                        _SM1 = gPARAMS02.SalarioMinimoDf
                        _GMP = _SM1 * 25
                        _SM3 = _SM1 * 3

                        DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        VariableTipoTrabajador = 0

                        ' Sorting by FECHA descending and taking the first row picks the most
                        ' recent rate row dated no later than now. With no such row, every rate
                        ' local keeps 0, so all eight terms and PIMSP come out 0.
                        dr = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")


                        If dr.Length > 0 Then
                            mdatosAusentismos = dr(0)
                            ISSSAI = mdatosAusentismos("cfp")
                            RPAI = mdatosAusentismos("cpp")
                            NDSP = mdatosAusentismos("pdp")
                            FCP = mdatosAusentismos("crpp")
                            ISST = mdatosAusentismos("ivp")
                            RTP = mdatosAusentismos("guard")
                            salmin = mdatosAusentismos("ivst")

                            ' Only these three columns are checked for DBNull. A DBNull in any
                            ' other column makes the conversion throw, which ends up in the Catch
                            ' before anything is stored.
                            ISSSSI = IIf(IsDBNull(mdatosAusentismos("retiro")), 0, mdatosAusentismos("retiro"))
                            _P = IIf(Not IsDBNull(mdatosAusentismos("cvp")), mdatosAusentismos("cvp"), 0)
                            STOTAL = IIf(Not IsDBNull(mdatosAusentismos("APINF")), mdatosAusentismos("APINF"), 0)
                        End If


                        ' Despite the names, DiasFaltas holds DINCAP and DiasAusentismos holds the
                        ' rest of DAUS. Both are Integers, so fractional totals are rounded to
                        ' even, with 2.5 becoming 2.
                        DiasAusentismos = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total

                        DiasFaltas = mCONCEPTOS.Item("DINCAP").Total

                        ' A worker without a registration row gets rt 0, which makes GMPE 0.
                        reg_patronal = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                        If reg_patronal.Length > 0 Then
                            mdRegPatronal = reg_patronal(0)
                            rt = mdRegPatronal("RIESGO_TRABAJO")
                        Else
                            rt = 0
                        End If

                        ' VariableTipoTrabajador is always 0 in this method, so it never changes a
                        ' day count. The first four terms use Dias - DINCAP days, and the later
                        ' ones use Dias - DAUS. Example: Dias 15, DAUS 4 and DINCAP 1 give 14 and
                        ' 11.
                        SalarioBase = _SM1 * (mPERIODO.Dias + VariableTipoTrabajador - DiasFaltas) * (ISSSAI / 100)


                        ' Only the part of SueldoIntegrado above _SM3 is charged. With _SM1 100, a
                        ' SueldoIntegrado of 450 and 14 days, the term is 150 × 14 × cpp/100; at
                        ' or below 300 it is 0.
                        If mTRABAJADOR.SueldoIntegrado > _SM3 Then
                            RPAI = (mTRABAJADOR.SueldoIntegrado - _SM3) * (mPERIODO.Dias + VariableTipoTrabajador - DiasFaltas) * (RPAI / 100)
                        Else

                            RPAI = 0
                        End If


                        NDSP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + VariableTipoTrabajador - DiasFaltas) * (NDSP / 100)
                        FCPE = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + VariableTipoTrabajador - DiasFaltas) * (FCP / 100)

                        Dim GMPE As Double
                        GMPE = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + VariableTipoTrabajador - (DiasFaltas + DiasAusentismos)) * (rt / 100)

                        ' At or above _GMP, the base is _SM1 × salmin instead of SueldoIntegrado.
                        ' Unlike the other terms, VariableTipoTrabajador is not added to the days
                        ' here.
                        If mTRABAJADOR.SueldoIntegrado >= _GMP Then

                            ISST = _SM1 * salmin * (mPERIODO.Dias - (DiasFaltas + DiasAusentismos)) * (ISST / 100)
                        Else

                            ISST = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + VariableTipoTrabajador - (DiasFaltas + DiasAusentismos)) * (ISST / 100)
                        End If

                        ' The "retiro" value read earlier is replaced here, so the stored sum uses
                        ' the RTP ("guard") rate instead.
                        ISSSSI = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + VariableTipoTrabajador - (DiasFaltas + DiasAusentismos)) * (RTP / 100)
                        ' IMSS follows the same cap rule as ISST but uses the "cvp" rate.
                        If mTRABAJADOR.SueldoIntegrado >= _GMP Then

                            IMSS = _SM1 * salmin * (mPERIODO.Dias + VariableTipoTrabajador - (DiasFaltas + DiasAusentismos)) * (_P / 100)

                            Riesgo_trabajo = _SM1 * salmin * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + VariableTipoTrabajador) * (STOTAL / 100)
                        Else
                            IMSS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + VariableTipoTrabajador - (DiasFaltas + DiasAusentismos)) * (_P / 100)
                            Riesgo_trabajo = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + VariableTipoTrabajador) * (STOTAL / 100)
                        End If


                        mCONCEPTOS.Item("PROIV").Total = ISST
                        mCONCEPTOS.Item("PROCV").Total = IMSS

                        ' Riesgo_trabajo is not part of this sum.
                        mCONCEPTOS.Item("PIMSP").Total = SalarioBase + RPAI + NDSP + FCPE + GMPE + ISST + ISSSSI + IMSS

                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes the housing provision as SueldoIntegrado × (Dias + Variable - DAUS) × 0.05.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        Dim Variable As Integer = 0

                        ' Variable becomes 1 only when the starting month has 31 days, the
                        ' category starts with "Q", the period ends the month, the worker type
                        ' starts with "C" and PagoConfianza is set. All five conditions are
                        ' evaluated, because And does not short-circuit.
                        If DiasMes = 31 And Microsoft.VisualBasic.Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Microsoft.VisualBasic.Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                            'Variable = "1" se da cuando la quincena del mes tiene 31 dias 
                            'Variable = "0" se da cuando la quincena del mes tiene mas o menos de 31 dias    
                            'Variable = 1 Nomina del mes tiene 31 dias

                            Variable = 1
                        End If


                        Dim DiasAusentismos As Integer = (mCONCEPTOS.Item("DAUS").Total)


                        ' Example: SueldoIntegrado 300, Dias 15, Variable 1 and DAUS 2 give 300 ×
                        ' 14 × 0.05 = 210. DAUS was rounded to an Integer above.
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + Variable - DiasAusentismos) * 0.05

                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes the bonus provision from a dias_aguinaldo value looked up by worker type and
    ''' seniority, then scales it by the paid days and the daily wage.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)



        Try

            Dim antiguedad As Integer

            With mCONCEPTOS

                ' DateDiff by year counts calendar-year boundaries crossed, not whole years
                ' served. A worker hired in the last month of one year and paid in the next gets
                ' seniority 2.
                antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim dias_aguinaldo As Integer
                Dim valor_provision As Double
                Dim dr_integracion() As Data.DataRow
                ' The seniority is matched as quoted text. With no matching row, valor_provision
                ' stays 0, so PROAG is set to 0.
                dr_integracion = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If dr_integracion.Length > 0 Then
                    dias_aguinaldo = dr_integracion(0)("dias_aguinaldo")
                    ' / is floating division, so the fraction is not truncated. Example: 15 days
                    ' of bonus, DNOM 15, DPEND 0 and SueldoDiario 200 give 15/365 × 15 × 200 ≈
                    ' 123.29.
                    valor_provision = dias_aguinaldo / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PROAG").Total = valor_provision

            End With

        Catch ex As Exception

            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Gives the same bonus provision as c_PROAG_PROVISION_AGUINALDO_ but writes it to AGUI. It
    ''' also adds one paid day under the same five-part condition used by
    ''' c_PINFP_PROVISION_INFONAVIT_.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO


                        Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim Variable As Integer = 0

                        If DiasMes = 31 And Microsoft.VisualBasic.Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Microsoft.VisualBasic.Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                            'Variable = "1" se da cuando la quincena del mes tiene 31 dias 
                            'Variable = "0" se da cuando la quincena del mes tiene mas o menos de 31 dias
                            'Variable = 1 Nomina del mes tiene 31 dias

                            Variable = 1
                        End If


                        Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim dias_aguinaldo As Integer
                        Dim valor_provision As Double
                        Dim dr_integracion() As Data.DataRow
                        dr_integracion = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

                        If dr_integracion.Length > 0 Then
                            dias_aguinaldo = dr_integracion(0)("dias_aguinaldo")
                            ' With Variable 1, the earlier example uses 16 days instead of 15,
                            ' giving 15/365 × 16 × 200 ≈ 131.51.
                            valor_provision = dias_aguinaldo / 365 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + Variable) * mTRABAJADOR.SueldoDiario
                        End If

                        mCONCEPTOS.Item("AGUI").Total = valor_provision

                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)

        End Try

    End Function

End Class
End Namespace
