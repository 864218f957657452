' Computes one worker's day-count and social-security provision concepts for a payroll period.
' Every method reads and writes totals in the shared concept collection, which is keyed by concept
' code. A concept marked Capturado usually takes its value from Cap1 instead of being computed.
' Many results read other concepts' totals: DNOM reads DVAC, DIASC, SEPD and the absence concepts;
' SEPD reads DNOM and DVIG; PIMSP reads DAUS, DINCAP, DNOM and DPEND. The caller's order of calls
' therefore decides which values each method sees. Flags in gPARAMS02 choose between branches, and
' global tables supply the row counts and rates.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Counts rest-day rows (tipo 'D') for the worker in gdtAUSENTISMOSc and stores the count only
    ''' in DDESC.Total. The function returns no value, and any error is only shown in a message box.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Trab As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim cantidad As Integer

            Dim FInicial As Date
            Dim FFinal As Date

            Trab = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            cantidad = 0

            ' A captured concept takes its manual Cap1 value and skips the table lookup entirely.
            If Conceptos("DDESC").Capturado Then
                Conceptos("DDESC").Total = Conceptos("DDESC").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", DDESC.Total is left untouched and
                ' keeps whatever value it already had.
                If gPARAMS02.PagoVigencia = "NO" Then

                    'Validacion Para Que Tome en Cuenta Si Es Movimiento de Baja o Algo Asi
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FInicial = Periodo.FechaCorteInicial
                        FFinal = Periodo.FechaCorteFinal
                    Else
                        FInicial = Periodo.FechaInicial
                        FFinal = Periodo.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, counting starts at
                    ' that date. For example, a window of 01/03 to 15/03 with the movement on
                    ' 10/03 counts only 10/03 to 15/03.
                    If Trab.FechaUltimoMov >= FInicial And Trab.FechaUltimoMov <= FFinal Then
                        FInicial = Trab.FechaUltimoMov
                    End If
                    'Fin De Validacion

                    Dim sCriterio As String

                    ' Each matching row counts as one day, so two rows for the same date count as
                    ' two.
                    sCriterio = "(cve146='" & Trab.Clave.Trim _
                        & "') and (fha194>='" & Format$(FInicial, "dd/MM/yyyy") _
                        & "' and fha194<='" & Format$(FFinal, "dd/MM/yyyy") _
                        & "') and (tipo ='D')"

                    Dim dRows() As DataRow

                    dRows = gdtAUSENTISMOSc.Select(sCriterio)
                    cantidad = dRows.Length

                    Conceptos("DDESC").Total = cantidad
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same rules as the DDESC count above, but counts rows of tipo 'X' into DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Trab As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim cantidad As Integer
            Dim FInicial As Date
            Dim FFinal As Date

            Trab = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            cantidad = 0

            If Conceptos("DIASX").Capturado Then
                Conceptos("DIASX").Total = Conceptos("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    'Validacion Para Que Tome en Cuenta Si Es Movimiento de Baja o Algo Asi
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FInicial = Periodo.FechaCorteInicial
                        FFinal = Periodo.FechaCorteFinal
                    Else
                        FInicial = Periodo.FechaInicial
                        FFinal = Periodo.FechaFinal
                    End If

                    ' The start of the window moves to the movement date only when that date lies
                    ' inside the window; otherwise the full window is used.
                    If Trab.FechaUltimoMov >= FInicial And Trab.FechaUltimoMov <= FFinal Then
                        FInicial = Trab.FechaUltimoMov
                    End If
                    'Fin De Validacion

                    Dim sCriterio As String

                    sCriterio = "(cve146='" & Trab.Clave.Trim _
                        & "') and (fha194>='" & Format$(FInicial, "dd/MM/yyyy") _
                        & "' and fha194<='" & Format$(FFinal, "dd/MM/yyyy") _
                        & "') and (tipo ='X')"

                    Dim dRows() As DataRow

                    dRows = gdtAUSENTISMOSc.Select(sCriterio)
                    cantidad = dRows.Length

                    Conceptos("DIASX").Total = cantidad
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts vacation rows (CLAVE_AUSENTISMO 'V') in gdtVACACIONES into DVAC. Unlike the DDESC and
    ''' DIASX counts, it has no PagoVigencia check, so it runs whatever that flag is set to.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Trab As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim cantidad As Integer

            Dim FInicial As Date
            Dim FFinal As Date

            Trab = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            cantidad = 0

            If Conceptos("DVAC").Capturado Then
                Conceptos("DVAC").Total = Conceptos("DVAC").Cap1
            Else
                ' The window is chosen by TipoCorteVacaciones, not by the absence cut setting used
                ' in the methods above.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FInicial = Periodo.FechaCorteInicial
                    FFinal = Periodo.FechaCorteFinal
                Else
                    FInicial = Periodo.FechaInicial
                    FFinal = Periodo.FechaFinal
                End If

                If Trab.FechaUltimoMov >= FInicial And Trab.FechaUltimoMov <= FFinal Then
                    FInicial = Trab.FechaUltimoMov
                End If
                Dim sCriterio As String

                sCriterio = "(CLAVE_TRABAJADOR='" & Trab.Clave.Trim _
                    & "') and (FECHA>='" & Format$(FInicial, "dd/MM/yyyy") _
                    & "' and FECHA<='" & Format$(FFinal, "dd/MM/yyyy") _
                    & "') and (CLAVE_AUSENTISMO ='V')"

                Dim dRows() As DataRow

                ' An empty result gives DVAC.Total = 0, which overwrites any earlier non-captured
                ' value.
                dRows = gdtVACACIONES.Select(sCriterio)
                cantidad = dRows.Length

                Conceptos("DVAC").Total = cantidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Payroll days (DNOM) come from one of three rules: a captured DNOM value, a captured DVIG
    ''' value, or a value computed from days worked. All three paths end with the result floored at
    ''' 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trab As CLS_TRABAJADORc
        Dim DeberianSer As Double = 0
        Dim Ausentismos As Double = 0
        Dim Vacaciones As Double = 0
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Try

            Trab = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS

            If Conceptos("DNOM").Capturado Then
                ' A captured DNOM also overwrites DVIG.Total, so later readers of DVIG see the
                ' same number.
                Conceptos("DNOM").Total = Conceptos("DNOM").Cap1
                Conceptos("DVIG").Total = Conceptos("DNOM").Cap1
            Else
                If Conceptos("DVIG").Capturado Then
                    ' Copies DVIG.Total, so c_DVIG_DiasTrabajados must already have loaded DVIG's
                    ' Cap1 value for this to match it.
                    Conceptos("DNOM").Total = Conceptos("DVIG").Total
                ElseIf gPARAMS02.PagoVigencia = "SI" Then
                    ' Vacaciones and Ausentismos are still 0 on this path, so the result is
                    ' DiasTrabajados - DVAC + SEPD. For example, 15 worked days, 2 vacation days
                    ' and SEPD 0 give 13.
                    Conceptos("DNOM").Total = Trab.DiasTrabajados - Conceptos("DVAC").Total
                    DeberianSer = Conceptos("DNOM").Total
                    Conceptos("DNOM").Total = DeberianSer - (Vacaciones + Ausentismos) + Conceptos("SEPD").Total
                Else
                    ' Example: 15 worked days plus SEPD 2 gives 17. Subtracting DVAC 1 and DIASC 0
                    ' gives 16. Absences DIASF 2 and DINCAP 1 then make DAUS 3, so DNOM ends at
                    ' 13.
                    DeberianSer = Trab.DiasTrabajados + Conceptos("SEPD").Total
                    Vacaciones = Conceptos("DVAC").Total + Conceptos("DIASC").Total
                    Ausentismos = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + _
                    Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                    Conceptos("DNOM").Total = DeberianSer - Vacaciones

                    ' This floor applies before absences are subtracted; the floor after the If
                    ' block covers the final value.
                    If Conceptos("DNOM").Total < 0 Then
                        Conceptos("DNOM").Total = 0
                    End If

                    ' Writing each absence total into its Cap1 means c_DINCAP_DiasIncapacidad and
                    ' c_DAUS_DiasAusentismos, which use Cap1 whenever it is nonzero, will return
                    ' these same figures if they are called afterwards.
                    Conceptos("DIASF").Cap1 = Conceptos("DIASF").Total
                    Conceptos("DINCAP").Cap1 = Conceptos("DINCAP").Total
                    Conceptos("DIASM").Cap1 = Conceptos("DIASM").Total
                    Conceptos("DIAST").Cap1 = Conceptos("DIAST").Total
                    Conceptos("DIASO").Cap1 = Conceptos("DIASO").Total
                    Conceptos("DIASP").Cap1 = Conceptos("DIASP").Total
                    Conceptos("DIASR").Cap1 = Conceptos("DIASR").Total
                    Conceptos("DIASS").Cap1 = Conceptos("DIASS").Total
                    Conceptos("DAUS").Cap1 = Conceptos("DINCAP").Cap1 + _
                    Conceptos("DIASM").Cap1 + _
                    Conceptos("DIAST").Cap1 + _
                    Conceptos("DIASF").Cap1 + _
                    Conceptos("DIASO").Cap1 + _
                    Conceptos("DIASP").Cap1 + _
                    Conceptos("DIASR").Cap1 + _
                    Conceptos("DIASS").Cap1

                    ' DAUS.Total is replaced by the sum of the eight absence concepts, discarding
                    ' any value set earlier by c_DAUS_DiasAusentismos or c_SEPD_SeptimoDia.
                    Conceptos("DAUS").Total = Conceptos("DINCAP").Total + _
                    Conceptos("DIASM").Total + _
                    Conceptos("DIAST").Total + _
                    Conceptos("DIASF").Total + _
                    Conceptos("DIASO").Total + _
                    Conceptos("DIASP").Total + _
                    Conceptos("DIASR").Total + _
                    Conceptos("DIASS").Total

                    Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + _
                    Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total

                    ' Absence days are removed from DNOM only on this non-vigencia path.
                    Conceptos("DNOM").Total = Conceptos("DNOM").Total - Conceptos("DAUS").Total
                End If
            End If

            If Conceptos("DNOM").Total < 0 Then
                Conceptos("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & Trab.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums into concept 49 every perception whose key appears as a whole entry in
    ''' ConceptosPrevisionSocial.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim sClave As String
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Concepto As CLS_CONCEPTO
            Dim Dias As Integer
            Dim SalarioMinimo As Double
            Dim Periodo As CLS_PERIODO
            Dim Trab As CLS_TRABAJADORc
            Dim SD_Total As Double
            Trab = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS

            ' Days on payroll plus DPEND form the day count multiplied by the minimum wage below.
            Dias = (Conceptos("DNOM").Total + Conceptos("DPEND").Total)

            SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(Trab, Periodo)
            SD_Total = SalarioMinimo * Dias
            SD_Total = Decimal.Truncate(SD_Total)
            ' Concept 49 is never reset here, so each matching total is added onto whatever value
            ' 49 already holds; calling this twice in one run counts every perception twice.
            For Each Concepto In mCONCEPTOS
                ' Example: a list of "01, 05" becomes ",01,05,". Key "05" searches for ",05," and
                ' matches, while key "5" searches for ",5," and does not match.
                sClave = Concepto.Clave.Trim & ","
                ' The list is wrapped in commas with spaces removed, so only a whole key matches
                ' (sClave already ends in a comma); the concept type must also be "P".
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & sClave) > 0 And Concepto.TipoConcepto.Trim() = "P" Then
                    Conceptos.Item("49").Total += Concepto.Total
                End If
            Next
            ' EX49 always mirrors the final value of concept 49.
            Conceptos("EX49").Total = Conceptos("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC from a captured Cap1 value or from the worker's DiasVacaciones. When the captured
    ''' Cap1 is 0, or the worker has no positive vacation days, DVAC.Total is left as it was. The
    ''' annual, balance and overtime arguments are not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trab As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim dias As Integer = 0
        Try
            Trab = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS

            If Conceptos.Item("DVAC").Capturado Then
                If Conceptos.Item("DVAC").Cap1 <> 0 Then
                    Conceptos.Item("DVAC").Total = Conceptos.Item("DVAC").Cap1
                End If
            Else

                dias = Trab.DiasVacaciones
                ' A value of 0 or less does not overwrite a DVAC total already filled by
                ' c_DVAC_DiasDeVacaciones.
                If dias > 0 Then
                    Conceptos.Item("DVAC").Total = dias
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes days in force (DVIG) as days worked minus vacation-type days, with a 15-day
    ''' override for some periods and a floor at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DVacaciones As Double = 0
        Dim DAusentismo As Double = 0
        Dim Trab As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Trab = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS

            If Conceptos("DVIG").Capturado Then
                Conceptos("DVIG").Total = Conceptos("DVIG").Cap1
                ' A captured DVIG skips the calculation below, including the 0 floor.
                Exit Function
            End If

            ' DPXP counts here as a vacation-type deduction, although DNOM does not subtract it.
            DVacaciones = Conceptos("DVAC").Total + Conceptos("DIASC").Total + Conceptos("DPXP").Total

            ' Only five absence concepts count toward this test; DINCAP, DIASM and DIAST are
            ' excluded.
            DAusentismo = Conceptos("DIASF").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total

            Conceptos("DVIG").Total = Trab.DiasTrabajados - DVacaciones
            If gPARAMS02.PagoVigencia = "NO" Then
                ' For a period whose category starts with "Q", 15 or more of these absence days
                ' force DVIG to exactly 15. For example, 15 worked days, 0 vacation days and 15
                ' absence days give 15 instead of being reduced.
                If Mid$(Periodo.Categoria, 1, 1) = "Q" And DAusentismo >= 15 Then
                    Conceptos("DVIG").Total = 15
                End If
            End If
            If Conceptos("DVIG").Total < 0 Then Conceptos("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trab.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the seventh-day concept (SEPD) from DNOM and DVIG, then recomputes DAUS. Because
    ''' DNOM itself reads SEPD.Total, the order in which these two run decides which value each one
    ''' sees.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Genera Septimo Dia
        Dim Dias As Integer = 0
        Dim Periodo As CLS_PERIODO
        Dim Trab As CLS_TRABAJADORc
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Trab = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                Dias = Conceptos("DNOM").Total / 6
            Else
                Dias = Conceptos("DVIG").Total / 6
            End If
            ' Cap1 and Total are always set from DNOM/6 and DVIG/6, whatever PagoVigencia is. For
            ' example, DVIG 12 gives SEPD.Total 2.
            Conceptos("SEPD").Cap1 = Conceptos("DNOM").Total / 6
            Conceptos("SEPD").Total = Conceptos("DVIG").Total / 6

            ' Periods of 7 days get no seventh-day value at all.
            If Periodo.Dias = 7 Then
                Conceptos("SEPD").Cap1 = 0
                Conceptos("SEPD").Total = 0
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + _
                Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
            Else
                ' With PagoVigencia other than "NO", DAUS is set to the constant 7, not to an
                ' absence sum.
                Conceptos("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & Trab.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Any nonzero Cap1 is used even when the concept is not marked captured; this includes a Cap1
    ''' written earlier by c_DNOM_DiasDeNomina. Otherwise the worker's DiasAusentismo is used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Trab As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Trab = mTRABAJADOR
            Conceptos = mCONCEPTOS

            If Conceptos("DAUS").Cap1 <> 0 Or Conceptos("DAUS").Capturado = True Then
                Conceptos("DAUS").Total = Conceptos("DAUS").Cap1
            Else
                Conceptos("DAUS").Total = Trab.DiasAusentismo
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's special-permit absences (tipo_ausentismo 'PE') within the period's own
    ''' dates into DPE. It uses neither cut dates nor the last-movement adjustment.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trab As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Dias As Integer

        Try
            Trab = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO


            Dim dtAUsentismos As DataTable = Trab.GetAusentismos


            If Not dtAUsentismos Is Nothing Then
                ' Dates are written as #MM/dd/yyyy# literals, the DataTable expression form for
                ' date constants, unlike the quoted dd/MM/yyyy strings used in the other filters.
                Dim sCriterio As String = _
                    "(fecha_ausentismo>=#" & Format$(Periodo.FechaInicial, "MM/dd/yyyy") _
              & "#) AND (fecha_ausentismo<=#" & Format$(Periodo.FechaFinal, "MM/dd/yyyy") _
              & "#) AND (tipo_ausentismo IN ('PE'))"

                Dim dRows() As DataRow

                dRows = dtAUsentismos.Select(sCriterio)
                Dias = dRows.Length
            End If
            ' When the worker has no absence table, Dias keeps its Integer default of 0, so DPE is
            ' set to 0.
            Conceptos("DPE").Total = Dias


        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso straight into DDESC. Captured values are ignored, unlike in
    ''' c_DDESC_DiasDeDescanso, which writes the same concept.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            Conceptos("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function


    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Conceptos = mCONCEPTOS
            ' A nonzero Cap1 wins even when the concept is not marked captured, so values written
            ' back by c_DNOM_DiasDeNomina take priority over the worker's DiasIncapacidad.
            If Conceptos("DINCAP").Cap1 <> 0 Or Conceptos("DINCAP").Capturado = True Then
                Conceptos("DINCAP").Total = Conceptos("DINCAP").Cap1
            Else
                Conceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the employer's social-security provision from percentage rates valid at the period
    ''' start. The base is either the worker's integrated salary or a multiple of SalarioMinimoDf,
    ''' and it is multiplied by the period days less incapacity and absence days. The provision
    ''' parts are summed into PIMSP, and two of them are also stored as PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Trab As CLS_TRABAJADORc
        Dim cfp, cpp, apinf, pdp, crpp, ivp, guard, riesgotrabajo, ivst, retiro, cvp As Double
        Dim dias, primaprod, diasFalta, diasIncPago As Integer
        Dim cfpp, cfppt3, pdpp, crppp As Double
        Dim proguard, proivp, proriesgo, providcv As Double

        Dim dRows() As DataRow
        Dim dRow As DataRow
        Dim Infonavit1 As Double
        Dim SMuma, SMumaSdoIntegrado, SMumaRiTr As Double

        Try

            Periodo = mPERIODO
            Conceptos = mCONCEPTOS
            Trab = mTRABAJADOR

            ' SMuma is the reference wage; 25 times it is the ceiling for the integrated salary,
            ' and 3 times it is the threshold for the excess-quota part.
            SMuma = gPARAMS02.SalarioMinimoDf

            SMumaSdoIntegrado = SMuma * 25

            SMumaRiTr = SMuma * 3

            dias = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))


            primaprod = 0

            ' The rates come from the most recent row dated on or before the start of the period.
            ' If no row qualifies, every rate stays 0 and every provision below is 0.
            dRows = dbPORCIMSS.Select("FECHA<=#" & Periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            'Esto es necesario realizarlo para poder actualizar los porcentajes del IMSS
            If dRows.Length > 0 Then
                dRow = dRows(0)
                cfp = dRow("cfp")
                cpp = dRow("cpp")
                pdp = dRow("pdp")
                crpp = dRow("crpp")
                ivp = dRow("ivp")
                guard = dRow("guard")
                ivst = dRow("ivst")
                ' Only retiro, cvp and APINF fall back to 0 when the column is null; the other
                ' rates are read directly.
                retiro = IIf(Not IsDBNull(dRow("retiro")), dRow("retiro"), 0)
                cvp = IIf(Not IsDBNull(dRow("cvp")), dRow("cvp"), 0)
                apinf = IIf(Not IsDBNull(dRow("APINF")), dRow("APINF"), 0)
            End If

            ' This assumes DAUS already includes the incapacity days, so subtracting DINCAP leaves
            ' only the non-incapacity absences.
            diasFalta = Conceptos("DAUS").Total - Conceptos("DINCAP").Total
            diasIncPago = Conceptos("DINCAP").Total

            ' The first registry row found for the worker supplies the work-risk rate; a worker
            ' with no row gets a rate of 0 and so a risk provision of 0.
            dRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dRows.Length > 0 Then
                dRow = dRows(0)
                riesgotrabajo = dRow("RIESGO_TRABAJO")
            Else
                riesgotrabajo = 0
            End If

            ' The fixed quota uses the reference wage, not the worker's salary, and removes only
            ' incapacity days.
            cfpp = SMuma * ((Periodo.Dias + primaprod) - diasIncPago) * (cfp / 100)

            If mTRABAJADOR.SueldoIntegrado > SMumaRiTr Then
                ' Only the salary above 3 times SMuma is charged. For example, SMuma 100,
                ' integrated salary 450, 15 days, 1 incapacity day and a cpp of 1.1 give (450-300)
                ' × 14 × 0.011 = 23.1.
                cfppt3 = (mTRABAJADOR.SueldoIntegrado - SMumaRiTr) * ((Periodo.Dias + primaprod) - diasIncPago) * (cpp / 100)
            Else
                cfppt3 = 0
            End If


            pdpp = mTRABAJADOR.SueldoIntegrado * ((Periodo.Dias + primaprod) - diasIncPago) * (pdp / 100)
            crppp = mTRABAJADOR.SueldoIntegrado * ((Periodo.Dias + primaprod) - diasIncPago) * (crpp / 100)

            ' This part and the ones after it remove both incapacity days and absence days from
            ' the period days.
            proriesgo = mTRABAJADOR.SueldoIntegrado * ((Periodo.Dias + primaprod) - (diasIncPago + diasFalta)) * (riesgotrabajo / 100)

            If mTRABAJADOR.SueldoIntegrado >= SMumaSdoIntegrado Then
                ' At or above 25 times SMuma, the base switches from the worker's salary to SMuma
                ' multiplied by ivst.
                proivp = SMuma * ivst * ((Periodo.Dias) - (diasIncPago + diasFalta)) * (ivp / 100)
            Else
                proivp = mTRABAJADOR.SueldoIntegrado * ((Periodo.Dias + primaprod) - (diasIncPago + diasFalta)) * (ivp / 100)
            End If
            proguard = mTRABAJADOR.SueldoIntegrado * ((Periodo.Dias + primaprod) - (diasIncPago + diasFalta)) * (guard / 100)

            If mTRABAJADOR.SueldoIntegrado >= SMumaSdoIntegrado Then
                providcv = SMuma * ivst * ((Periodo.Dias + primaprod) - (diasIncPago + diasFalta)) * (cvp / 100)
                Infonavit1 = SMuma * ivst * (Conceptos("DNOM").Total + Conceptos("DPEND").Total + primaprod) * (apinf / 100)
            Else
                providcv = mTRABAJADOR.SueldoIntegrado * ((Periodo.Dias + primaprod) - (diasIncPago + diasFalta)) * (cvp / 100)
                Infonavit1 = mTRABAJADOR.SueldoIntegrado * (Conceptos("DNOM").Total + Conceptos("DPEND").Total + primaprod) * (apinf / 100)
            End If


            Conceptos("PROIV").Total = proivp
            Conceptos("PROCV").Total = providcv

            ' PIMSP is the sum of eight parts; PROIV and PROCV above also store two of those parts
            ' separately.
            Conceptos("PIMSP").Total = cfpp + cfppt3 + pdpp + crppp + proriesgo + proivp + proguard + providcv
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
End Class
