' Payroll formulas for one worker and one period, each reading and writing totals in a shared
' concept collection keyed by concept code. Every formula first checks the concept's Capturado
' flag, and when it is set copies the captured Cap1 value into Total instead of calculating. Day
' counts (vacation, rest, worked and payroll days, seventh day) come first, then social-welfare
' and exempt sums, then the IMSS and INFONAVIT provisions, which read the day totals left by the
' earlier formulas. The functions return no value; results reach the caller only through the
' collection. Errors are shown in a message box, and any totals already written before the failure
' stay in the collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's rest-for-vacation days as the absence rows of type X in the period
    ''' window. A captured value wins; when PagoVigencia is not "NO", the total is left as it
    ''' already was.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim this_TRABAJADOR As CLS_TRABAJADORc
            Dim oconceptos As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            this_TRABAJADOR = mTRABAJADOR
            oconceptos = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim tNumeroDia As Integer = 0
            ' A captured concept short-circuits the formula: Total takes Cap1 and nothing is
            ' queried.
            If oconceptos("DIASX").Capturado Then
                oconceptos("DIASX").Total = oconceptos("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Filtro As String
                Dim dr As DataRow()
                Dim fechaNO As Date
                Dim fechaSI As Date
                ' Cut type "A" uses the period's cut dates as the window, and any other value uses
                ' the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaNO = oPERIODO.FechaCorteInicial
                    fechaSI = oPERIODO.FechaCorteFinal
                Else
                    fechaNO = oPERIODO.FechaInicial
                    fechaSI = oPERIODO.FechaFinal
                End If
                ' If the worker's last movement date falls inside the window, the window starts
                ' there instead, so days before it are not counted. For example, with a window of
                ' 01/03 to 15/03 and a movement on 10/03, only rows from 10/03 to 15/03 are
                ' counted.
                If this_TRABAJADOR.FechaUltimoMov >= fechaNO And this_TRABAJADOR.FechaUltimoMov <= fechaSI Then
                    fechaNO = this_TRABAJADOR.FechaUltimoMov
                End If
                ' Dates are formatted as dd/MM/yyyy text inside the DataTable filter expression,
                ' and the result is the number of matching rows, one per absence day.
                Filtro = "(cve146='" & this_TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fechaNO, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaSI, "dd/MM/yyyy") & "') and (tipo ='X')"
                dr = gdtAUSENTISMOSc.Select(Filtro)
                tNumeroDia = dr.Length
                oconceptos("DIASX").Total = tNumeroDia
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days as rows with absence key "V" for this worker in the vacation table,
    ''' inside a window built the same way as the one for type-X rest days.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim this_TRABAJADOR As CLS_TRABAJADORc
            Dim oconceptos As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            this_TRABAJADOR = mTRABAJADOR
            oconceptos = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim tNumeroDia As Integer = 0
            If oconceptos("DVAC").Capturado Then
                oconceptos("DVAC").Total = oconceptos("DVAC").Cap1
                Exit Function
            End If

            Dim Filtro As String
            Dim dr As DataRow()
            Dim fechaNO As Date
            Dim fechaSI As Date

            ' The vacation cut type is a separate parameter from the absence cut type, so the two
            ' counts can use different windows for the same period.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                fechaNO = oPERIODO.FechaCorteInicial
                fechaSI = oPERIODO.FechaCorteFinal
            Else
                fechaNO = oPERIODO.FechaInicial
                fechaSI = oPERIODO.FechaFinal
            End If
            If this_TRABAJADOR.FechaUltimoMov >= fechaNO And this_TRABAJADOR.FechaUltimoMov <= fechaSI Then
                fechaNO = this_TRABAJADOR.FechaUltimoMov
            End If
            ' Each matching row adds one day, so 3 vacation rows in the window give DVAC = 3.
            Filtro = "(CLAVE_TRABAJADOR='" & this_TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fechaNO, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaSI, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            dr = gdtVACACIONES.Select(Filtro)
            tNumeroDia = dr.Length
            oconceptos("DVAC").Total = tNumeroDia

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts advance vacation days from the advance-vacation table, unless a captured value is
    ''' present.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim this_TRABAJADOR As CLS_TRABAJADORc
            Dim oconceptos As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            this_TRABAJADOR = mTRABAJADOR
            oconceptos = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim tNumeroDia As Integer = 0
            If oconceptos("DVAA").Capturado Then
                oconceptos("DVAA").Total = oconceptos("DVAA").Cap1
                Exit Function
            End If

            Dim Filtro As String
            Dim dr As DataRow()
            Dim fechaNO As Date
            Dim fechaSI As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                fechaNO = oPERIODO.FechaCorteInicial
                fechaSI = oPERIODO.FechaCorteFinal
            Else
                fechaNO = oPERIODO.FechaInicial
                fechaSI = oPERIODO.FechaFinal
            End If
            If this_TRABAJADOR.FechaUltimoMov >= fechaNO And this_TRABAJADOR.FechaUltimoMov <= fechaSI Then
                fechaNO = this_TRABAJADOR.FechaUltimoMov
            End If
            ' This filter uses only the worker key and absence key "V", so the count takes every
            ' such row in the table whatever its date.
            Filtro = "(CLAVE_TRABAJADOR = '" & this_TRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
            dr = gdtVACACIONESANTI.Select(Filtro)
            tNumeroDia = dr.Length
            ' The count is written to Cap1 as well as Total, so later reads of Cap1 see the
            ' calculated value.
            oconceptos("DVAA").Cap1 = tNumeroDia
            oconceptos("DVAA").Total = tNumeroDia

        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Worked days in force: the worker's worked days minus vacation, DIASC and DPXP days, with a
    ''' cap for quincenal periods and a floor of zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oconceptos As CLS_COLLECTION_CONCEPTOS
        Dim tDIASC As Double = 0
        Dim tDIASX As Double = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oconceptos = mCONCEPTOS

            If oconceptos("DVIG").Capturado Then
                oconceptos("DVIG").Total = oconceptos("DVIG").Cap1
                Exit Function
            End If

            ' Only tDIASC is subtracted; tDIASX is used just as a comparison in the quincenal cap
            ' below.
            tDIASC = oconceptos("DVAC").Total + oconceptos("DIASC").Total + oconceptos("DPXP").Total
            tDIASX = oconceptos("DIASF").Total + oconceptos("DIASO").Total + oconceptos("DIASP").Total + oconceptos("DIASR").Total + oconceptos("DIASS").Total

            ' For example, 15 worked days with DVAC 2, DIASC 1 and DPXP 0 give DVIG = 12.
            oconceptos("DVIG").Total = oTRABAJADOR.DiasTrabajados - tDIASC

            If gPARAMS02.PagoVigencia = "NO" Then
                ' For a period whose category starts with "Q", if the absences in tDIASX exceed
                ' the worked days (say 16 against 15), DVIG is reset to the worked days.
                If Mid(oPERIODO.Categoria, 1, 1) = "Q" And tDIASX > oTRABAJADOR.DiasTrabajados Then
                    oconceptos("DVIG").Total = oTRABAJADOR.DiasTrabajados
                End If
            End If
            ' The zero floor keeps large deductions from producing a negative day count.
            If oconceptos("DVIG").Total < 0 Then oconceptos("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Payroll days. A captured DNOM also overwrites DVIG, a captured DVIG is copied into DNOM, and
    ''' otherwise the count comes from worked days, the seventh day and absences, depending on
    ''' PagoVigencia.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oconceptos As CLS_COLLECTION_CONCEPTOS
        Dim tDIASC As Double = 0
        Dim tDIASX As Double = 0
        Dim tDNOM As Double = 0

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oconceptos = mCONCEPTOS

            If oconceptos("DNOM").Capturado Then
                oconceptos("DNOM").Total = oconceptos("DNOM").Cap1
                oconceptos("DVIG").Total = oconceptos("DNOM").Cap1
            ElseIf oconceptos("DVIG").Capturado Then
                ' This uses DVIG's Total, which c_DVIG_DiasTrabajados has already set to Cap1 when
                ' DVIG is captured and it has run first.
                oconceptos("DNOM").Total = oconceptos("DVIG").Total
            Else
                ' The SEPD total read in both branches is whatever the seventh-day concept holds
                ' when this runs, so the result depends on whether c_SEPD_SeptimoDia has already
                ' run.
                If gPARAMS02.PagoVigencia = "SI" Then
                    oconceptos("DNOM").Total = oTRABAJADOR.DiasTrabajados - oconceptos("DVAC").Total
                    tDNOM = oconceptos("DNOM").Total
                    ' In this branch tDIASC and tDIASX are still zero, so the result is worked
                    ' days minus vacation plus seventh day. For example, 15 - 2 + 2.5 = 15.5.
                    oconceptos("DNOM").Total = tDNOM - (tDIASC + tDIASX) + oconceptos("SEPD").Total
                Else
                    ' The seventh day is added before any days are subtracted. For example, 15
                    ' worked days plus SEPD 2.5 gives 17.5.
                    tDNOM = oTRABAJADOR.DiasTrabajados + oconceptos("SEPD").Total
                    tDIASC = oconceptos("DVAC").Total + oconceptos("DIASC").Total
                    tDIASX = oconceptos("DIASF").Total + oconceptos("DINCAP").Total + oconceptos("DIASM").Total + oconceptos("DIAST").Total + oconceptos("DIASO").Total + oconceptos("DIASP").Total + oconceptos("DIASR").Total + oconceptos("DIASS").Total

                    ' Continuing the example, subtracting DVAC 2 and DIASC 0 gives 15.5, floored
                    ' at zero.
                    oconceptos("DNOM").Total = tDNOM - tDIASC
                    If oconceptos("DNOM").Total < 0 Then oconceptos("DNOM").Total = 0

                    ' Each absence concept's calculated Total is copied into its Cap1, so both
                    ' fields hold the same day count afterwards.
                    oconceptos("DIASF").Cap1 = oconceptos("DIASF").Total
                    oconceptos("DINCAP").Cap1 = oconceptos("DINCAP").Total
                    oconceptos("DIASM").Cap1 = oconceptos("DIASM").Total
                    oconceptos("DIAST").Cap1 = oconceptos("DIAST").Total
                    oconceptos("DIASO").Cap1 = oconceptos("DIASO").Total
                    oconceptos("DIASP").Cap1 = oconceptos("DIASP").Total
                    oconceptos("DIASR").Cap1 = oconceptos("DIASR").Total
                    oconceptos("DIASS").Cap1 = oconceptos("DIASS").Total

                    ' DAUS collects the eight absence concepts (DIASF, DINCAP, DIASM, DIAST,
                    ' DIASO, DIASP, DIASR and DIASS) in both Cap1 and Total; the provision
                    ' formulas later read DAUS.Total.
                    oconceptos("DAUS").Cap1 = oconceptos("DINCAP").Cap1 + oconceptos("DIASM").Cap1 + oconceptos("DIAST").Cap1 + oconceptos("DIASF").Cap1 + oconceptos("DIASO").Cap1 + oconceptos("DIASP").Cap1 + oconceptos("DIASR").Cap1 + oconceptos("DIASS").Cap1
                    oconceptos("DAUS").Total = oconceptos("DINCAP").Total + oconceptos("DIASM").Total + oconceptos("DIAST").Total + oconceptos("DIASF").Total + oconceptos("DIASO").Total + oconceptos("DIASP").Total + oconceptos("DIASR").Total + oconceptos("DIASS").Total
                    oconceptos("DAUS").Total = oconceptos("DIASF").Total + oconceptos("DINCAP").Total + oconceptos("DIASM").Total + oconceptos("DIAST").Total + oconceptos("DIASO").Total + oconceptos("DIASP").Total + oconceptos("DIASR").Total + oconceptos("DIASS").Total

                    ' Absence days are subtracted last. For example, 15.5 minus 3 absence days
                    ' gives DNOM = 12.5.
                    oconceptos("DNOM").Total = oconceptos("DNOM").Total - oconceptos("DAUS").Total

                End If
            End If
            ' The final floor applies to every branch, including the captured ones.
            If oconceptos("DNOM").Total < 0 Then oconceptos("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay days: one sixth of DNOM when PagoVigencia is "NO", otherwise one sixth of
    ''' DVIG, and zero for 7-day periods.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oconceptos As CLS_COLLECTION_CONCEPTOS
        Dim tNUMERODIAS As Double
        Dim tMonto As Object
        Dim tSUMA As Integer = 0
        Dim v_aguino As DateTime
        Dim j As Integer = 0

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oconceptos = mCONCEPTOS

            If oconceptos("SEPD").Capturado Then
                oconceptos("SEPD").Total = oconceptos("SEPD").Cap1
            Else
                ' For example, DNOM = 12 gives 12 / 6 = 2 seventh days; fractions are kept, so 13
                ' gives about 2.1667.
                If gPARAMS02.PagoVigencia = "NO" Then
                    tMonto = oconceptos("DNOM").Total / 6
                Else
                    tMonto = oconceptos("DVIG").Total / 6
                End If
                oconceptos("SEPD").Cap1 = tMonto
                oconceptos("SEPD").Total = tMonto
                ' A period of exactly 7 days clears both Cap1 and Total to zero, overriding the
                ' sixth computed just above.
                If oPERIODO.Dias = 7 Then
                    oconceptos("SEPD").Cap1 = 0
                    oconceptos("SEPD").Total = 0
                End If
            End If

            ' DAUS is recalculated from the eight absence totals here even when SEPD was captured,
            ' so this refreshes the sum for the formulas that run afterwards.
            If gPARAMS02.PagoVigencia = "NO" Then
                oconceptos("DAUS").Total = oconceptos("DIASF").Total + oconceptos("DINCAP").Total + oconceptos("DIASM").Total + oconceptos("DIAST").Total + oconceptos("DIASO").Total + oconceptos("DIASP").Total + oconceptos("DIASR").Total + oconceptos("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day days for advance vacation: DVAA total divided by 6 (for example, 3 days give
    ''' 0.5), unless captured.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oconceptos As CLS_COLLECTION_CONCEPTOS

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oconceptos = mCONCEPTOS

            If oconceptos("SEPVA").Capturado Then
                oconceptos("SEPVA").Total = oconceptos("SEPVA").Cap1
                Exit Function
            End If
            oconceptos("SEPVA").Total = oconceptos("DVAA").Total / 6
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Social-welfare total: adds the Total of every perception-type concept whose key is listed in
    ''' the ConceptosPrevisionSocial parameter into concept 49, then copies it to EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oconceptos As CLS_COLLECTION_CONCEPTOS

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oconceptos = mCONCEPTOS

            For Each mCon As CLS_CONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas makes, for example, "5" match only ",5," and not part
                ' of ",15,".
                Dim filtro As String = "," & mCon.Clave.Trim & ","
                ' Spaces are removed and a leading comma is added to the parameter, so "01,
                ' 05,49," becomes ",01,05,49,". An entry matches only if a comma follows it, so a
                ' last entry without a trailing comma never matches.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), filtro) > 0 And mCon.TipoConcepto.Trim() = "P" Then
                    oconceptos("49").Total += mCon.Total
                End If
            Next
            ' Concept 49 is added to, not reset, so its result includes any Total it held before
            ' this ran.
            oconceptos("EX49").Total = oconceptos("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    '************************************************************************
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total exempt amount: sums Exento over perception concepts with a non-zero Total, plus
        ' concept 49 whatever its type or total, and stores the sum in EXEN.
        Try
            Dim tSubsidio As Double
            tSubsidio = 0
            For Each mControl As CLS_CONCEPTO In mCONCEPTOS
                ' The Or means concept 49 is counted even when its Total is zero or its type is
                ' not "P"; it is still counted only once, since the loop visits each concept once.
                If (mControl.TipoConcepto.Trim = "P" And mControl.Total <> 0) Or
                    mControl.Clave.Trim = "49" Then
                    tSubsidio += mControl.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = tSubsidio
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '************************************************************************
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim tFactorSubcidio As Double
            Dim tTotalExento As Double
            Dim tDeducible As Double
            Dim tNoDeducible As Double

            oCONCEPTOS = mCONCEPTOS

            ' With a zero factor the formula stops early and leaves EXDED and EXNDE with whatever
            ' values they already had.
            If gPARAMS02.FactorSubcidio = 0 Then
                Exit Function
            End If
            ' The factor is a percentage. For example, factor 53 on EXEN 1000 gives EXDED = 530
            ' and EXNDE = 470.
            tFactorSubcidio = gPARAMS02.FactorSubcidio / 100
            tTotalExento = oCONCEPTOS("EXEN").Total
            tDeducible = tTotalExento * tFactorSubcidio
            tNoDeducible = tTotalExento - tDeducible

            oCONCEPTOS("EXDED").Total = tDeducible
            oCONCEPTOS("EXNDE").Total = tNoDeducible

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    '************************************************************************
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable-perception calculation is delegated entirely to the shared module
            ' routine, working on the same worker, period and concept collection.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    '************************************************************************
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Employer IMSS provision: each contribution branch is a daily base times a day count
        ' times a percentage, and PIMSP is the sum of eight branches, with PROIV and PROCV also
        ' stored separately.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oconceptos As CLS_COLLECTION_CONCEPTOS
        Dim tSUMA As Integer = 0
        Dim tDiasMesCompleto As Integer = 0
        Try
            oPERIODO = mPERIODO
            oconceptos = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            ' The concept's AplicaUma flag chooses the daily UMA or the minimum wage as the base
            ' unit. The two multiples derived from it are 25 times and 3 times that unit, despite
            ' the names.
            Dim tUMA As Double = IIf(oconceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim tUMA_X_3VECES As Double = tUMA * 25
            Dim tUMA_3VECES As Double = tUMA * 3
            Dim tPorcCuotaFijaP As Double
            Dim tPorcExcedenteP As Double
            Dim tPorcPrestacionesDineroP As Double
            Dim tPorcGastosMedicosP As Double
            Dim tPorcRiesgoTrabajoP As Double
            Dim tPorcInvalidezP As Double
            Dim tPorcGuarderiasPrestacionesSocialesP As Double
            Dim tPorcIVSTrabajadorP As Double
            Dim tRetiroP As Double
            Dim tCVP As Double
            Dim tAportInfonavit As Double
            Dim tDiasBimestre As Integer
            Dim tSueldoImta As Integer
            Dim j As Integer = 0

            Dim upcv_vmi As Double

            ' A period category starting with "S" adds one day to every day count below, and any
            ' other category adds none.
            Dim categoria As Integer = IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 1, 0) 'dias descanso
            Dim diasBimestre As Integer = System.DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim mesFin As Integer = 0

            Dim dr As DataRow()
            ' Rates come from the latest rate row whose FECHA is not after the current time; if no
            ' row matches, every rate stays zero and so does every branch.
            dr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If dr.Length > 0 Then
                Dim dataRow As DataRow = dr(0)
                tPorcCuotaFijaP = dataRow.Item("cfp")
                tPorcExcedenteP = dataRow.Item("cpp")
                tPorcPrestacionesDineroP = dataRow.Item("pdp")
                tPorcGastosMedicosP = dataRow.Item("crpp")
                tPorcIVSTrabajadorP = dataRow.Item("ivp")
                tPorcGuarderiasPrestacionesSocialesP = dataRow.Item("guard")
                tPorcInvalidezP = dataRow.Item("ivst")
                ' Retiro, CV and APINF may be null in the rate table and fall back to zero; the
                ' other columns are read directly.
                tRetiroP = IIf(Not IsDBNull(dataRow.Item("retiro")), dataRow.Item("retiro"), 0)
                tCVP = IIf(Not IsDBNull(dataRow.Item("cvp")), dataRow.Item("cvp"), 0)
                upcv_vmi = IIf(Not IsDBNull(dataRow.Item("APINF")), dataRow.Item("APINF"), 0)
            End If
            ' tDiasBimestre holds the absence days other than incapacity, and tSueldoImta holds
            ' the incapacity days. Both are Integer, so fractional totals are rounded to whole
            ' days.
            tDiasBimestre = oconceptos("DAUS").Total - oconceptos("DINCAP").Total
            tSueldoImta = oconceptos("DINCAP").Total

            ' The risk-of-work rate is taken from the worker's first employer-registration row, or
            ' zero when the worker has none.
            dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dr.Length > 0 Then
                Dim dataRow As DataRow = dr(0)
                tPorcRiesgoTrabajoP = dataRow.Item("RIESGO_TRABAJO")
            Else
                tPorcRiesgoTrabajoP = 0
            End If
            'CUOTA FIJA P
            Dim cuotafijapp As Double = tUMA * (oPERIODO.Dias + categoria + mesFin - tSueldoImta) * (tPorcCuotaFijaP / 100)

            'EXCEDENTE P
            Dim excpatpp As Double
            ' The surplus branch charges only on the part of the integrated wage above 3 times the
            ' unit. For example, a wage of 500 with a unit of 100 is charged on 200 per day.
            If mTRABAJADOR.SueldoIntegrado > tUMA_3VECES Then
                excpatpp = (mTRABAJADOR.SueldoIntegrado - tUMA_3VECES) * (oPERIODO.Dias + categoria + mesFin - tSueldoImta) * (tPorcExcedenteP / 100)
            Else
                excpatpp = 0
            End If

            'PRESTACIONES EN DINERO
            Dim prestadineropp As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + categoria + mesFin - tSueldoImta) * (tPorcPrestacionesDineroP / 100)

            'GASTOS MEDICOS PENSIONADOS P
            Dim gmedicospp As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + categoria + mesFin - tSueldoImta) * (tPorcGastosMedicosP / 100)

            ' RIESGO TRABAJO P
            Dim riesgotrp As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + categoria + mesFin - (tSueldoImta + tDiasBimestre)) * (tPorcRiesgoTrabajoP / 100)

            'INVALIDEZ VIDA
            Dim ivp As Double
            ' Cuota fija, surplus, cash benefits and medical expenses subtract only incapacity
            ' days, while risk, IV, nurseries and CV subtract all absences. For example, with 7
            ' days, category "S", 1 incapacity day and DAUS 3, the first group uses 7 days and the
            ' second uses 5.
            If mTRABAJADOR.SueldoIntegrado >= tUMA_X_3VECES Then
                ivp = tUMA * tPorcInvalidezP * (oPERIODO.Dias + categoria - (tSueldoImta + tDiasBimestre)) * (tPorcIVSTrabajadorP / 100)
            Else
                ivp = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + categoria + mesFin - (tSueldoImta + tDiasBimestre)) * (tPorcIVSTrabajadorP / 100)
            End If
            'GUARDERIAS PRESTACIONES SOCIALES
            Dim guarderiappss As Double = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + categoria + mesFin - (tSueldoImta + tDiasBimestre)) * (tPorcGuarderiasPrestacionesSocialesP / 100)

            'CESANTIA EN EDAD AVANZADA
            Dim cvp As Double
            Dim cvpSD As Double
            ' At or above 25 times the unit, CV is charged on the unit times the ivst column
            ' rather than on the worker's integrated wage.
            If mTRABAJADOR.SueldoIntegrado >= tUMA_X_3VECES Then
                cvp = tUMA * tPorcInvalidezP * (oPERIODO.Dias + categoria + mesFin - (tSueldoImta + tDiasBimestre)) * (tCVP / 100)
                cvpSD = tUMA * tPorcInvalidezP * (oconceptos("DNOM").Total + oconceptos("SEPD").Total + oconceptos("DPEND").Total + mesFin) * (upcv_vmi / 100)
            Else
                cvp = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + categoria + mesFin - (tSueldoImta + tDiasBimestre)) * (tCVP / 100)
                cvpSD = mTRABAJADOR.SueldoIntegrado * (oconceptos("DNOM").Total + oconceptos("SEPD").Total + oconceptos("DPEND").Total + mesFin) * (upcv_vmi / 100)
            End If
            ' IV and CV are also stored in their own concepts, PROIV and PROCV, so they can be
            ' reported apart from the total.
            oconceptos("PROIV").Total = ivp
            oconceptos("PROCV").Total = cvp

            ' cvpSD is not part of the sum; PIMSP contains only the eight branch amounts.
            Dim sumarPIMSP As Double = cuotafijapp + excpatpp + prestadineropp + gmedicospp + riesgotrp + ivp + guarderiappss + cvp
            oconceptos("PIMSP").Total = sumarPIMSP

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT provision: 5% of the integrated wage times the period days, plus the "S" extra day
    ''' and a possible month-end day, minus all absence days in DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim this_TRABAJADOR As CLS_TRABAJADORc
            Dim oconceptos As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            this_TRABAJADOR = mTRABAJADOR
            oconceptos = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim categoria As Integer = IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim diasBimestre As Integer = System.DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim aportMesFin As Integer = 0

            ' The extra month-end day applies only when the period's month has 31 days, the
            ' category starts with "Q", the period is flagged as month end, the worker type starts
            ' with "C" and PagoConfianza is on.
            If diasBimestre = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                If gPARAMS02.PagoConfianza = True Then
                    aportMesFin = 1
                End If
            End If
            ' DAUS is assigned to an Integer, so a fractional absence total is rounded to whole
            ' days.
            Dim tDiasBimestre As Integer = oconceptos("DAUS").Total
            ' For example, a wage of 400 over 15 days, with a month-end day and 1 absence day,
            ' gives 400 × 15 × 0.05 = 300.
            oconceptos("PINFP").Total = this_TRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + categoria + aportMesFin - tDiasBimestre) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
End Class
