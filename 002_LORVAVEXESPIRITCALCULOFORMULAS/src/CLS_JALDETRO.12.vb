' Payroll day-count formulas for one worker and period. Each method reads the worker, the period
' and the keyed concept collection, and writes its results into fields such as TOTAL and CAP1 of
' those concepts. None of them returns a value, so every call returns Nothing. Most first honor a
' captured value (CAPTURADO or a non-zero CAP1) and otherwise derive the figure from worker
' properties, gPARAMS02 settings or rows of the global vacation tables. The methods are linked
' through shared concepts: DVAC.CAP1 feeds DNOM and DVIG, SEPD and DVIG feed DNOM, DNOM and DPEND
' feed 49, and the absence concepts feed DVIG, DNOM and the deductions of c_SEPD_SeptimoDia, so
' each input must already hold its value when a reader runs. Errors are caught per method and
' shown in a message box, and any fields written before the failure stay as they are.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_RUTINASLOCALES
Imports System.Windows.Forms


#End Region

Partial Public Class CLS_JALDETRO : Implements I_FORMULARIO

#Region "FORMULAS ESPECIALES II"


#Region "CALCULO DE DIAS DE VACACIONES"
    ''' <summary>
    ''' Fills DVAC. A captured entry copies CAP1 into TOTAL. Otherwise CAP1 counts the worker's 'V'
    ''' rows in gdtVACACIONES within the date window, CAP2 counts all the worker's 'V' rows in
    ''' gdtVACACIONESANTI, and TOTAL is their sum. For example, 3 rows in the window and 2 in the
    ''' other table give CAP1 3, CAP2 2 and TOTAL 5. DNOM and DVIG read only CAP1, so only the
    ''' window count reaches them. Because the method is Overridable, a derived class can replace
    ''' this rule.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones _
    (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim xTRABAJADOR As Calculo.CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim fecha_inicial As Date
            Dim fecha_final As Date
            Dim xfiltro As String
            Dim xfiltroinc As String
            Dim vacaciones() As DataRow
            Dim vacacionesant() As DataRow
            Dim VAC As Integer = 0
            Dim VACant As Integer = 0

            ' A captured DVAC skips both table lookups, so CAP1 and CAP2 keep whatever was
            ' entered.
            If xCONCEPTOS("DVAC").CAPTURADO Then
                xCONCEPTOS("DVAC").TOTAL = xCONCEPTOS("DVAC").CAP1
            Else
                ' TipoCorteVacaciones "A" takes the period's cut dates as the window, and any
                ' other value uses the period's own dates. c_DNOM_DiasDeNomina and
                ' c_DVIG_DiasTrabajados build the same window, so a change here must be made in
                ' all three.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fecha_inicial = xPERIODO.FechaCorteInicial
                    fecha_final = xPERIODO.FechaCorteFinal
                Else
                    fecha_inicial = xPERIODO.FechaInicial
                    fecha_final = xPERIODO.FechaFinal
                End If
                ' When the worker's last movement falls inside the window, the window starts
                ' there, so earlier days drop out. For example, a window from the 1st to the 15th
                ' with a movement on the 10th becomes the 10th to the 15th. Both ends are
                ' inclusive.
                If xTRABAJADOR.FechaUltimoMov >= fecha_inicial And xTRABAJADOR.FechaUltimoMov <= fecha_final Then
                    fecha_inicial = xTRABAJADOR.FechaUltimoMov
                End If
                ' Single quotes in the key are doubled so the DataTable filter literal stays
                ' intact; AB'C becomes AB''C.
                xfiltro = "(CLAVE_TRABAJADOR = '" & xTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(fecha >= '" & Format(fecha_inicial, "dd/MM/yyyy") & "' and " & _
                                            "fecha <='" & Format(fecha_final, "dd/MM/yyyy") & "') and " & _
                                            "(CLAVE_AUSENTISMO ='V')"

                ' Each matching row counts as one day, so VAC is a row count and not a sum of any
                ' column.
                vacaciones = gdtVACACIONES.Select(xfiltro)

                VAC = vacaciones.Length

                xfiltroinc = "(CLAVE_TRABAJADOR = '" & xTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(CLAVE_AUSENTISMO ='V')"

                ' This query has no date condition, so every 'V' row of the worker in
                ' gdtVACACIONESANTI counts, whatever the period.
                vacacionesant = gdtVACACIONESANTI.Select(xfiltroinc)

                VACant = vacacionesant.Length

                ' CAP1 and CAP2 are overwritten on each non-captured run, so counts from earlier
                ' runs do not build up.
                xCONCEPTOS("DVAC").CAP1 = VAC
                xCONCEPTOS("DVAC").CAP2 = VACant
                xCONCEPTOS("DVAC").TOTAL = VAC + VACant

            End If

        Catch ex As Exception
            ' The error is only shown and not rethrown, so the function returns Nothing exactly as
            ' in the normal path.
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try

    End Function
#End Region

#Region "CALCULO DE DIAS DE NOMINA"
    ''' <summary>
    ''' Computes DNOM, and on some paths also DVIG, the CAP1 copies of the absence concepts and
    ''' DAUS. A captured DNOM is copied into both DNOM and DVIG. Otherwise the count starts from the
    ''' worker's days, is reduced by the 'V' rows of gdtVACACIONESPERANT in the date window, and is
    ''' floored at 0. It reads DVAC.CAP1, SEPD.TOTAL, DVIG.TOTAL and the absence concepts, so those
    ''' must be computed before this runs.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina _
        (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim AUSTOT As Double = 0
        Dim DVIG As Double = 0 'Dias de vigencia que se omitira por que no abran de pagarse
        Dim DDIV As Double = 0

        Try
            Dim xTRABAJADOR As Calculo.CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim fecha_inicial As Date
            Dim fecha_final As Date
            Dim vacacionesantnoproc() As DataRow
            Dim diasanvno As Integer

            'CALCULO DE DIAS DE NOMINA

            diasanvno = 0


            ' Same window rule as in c_DVAC_DiasDeVacaciones: cut dates for TipoCorteVacaciones
            ' "A", period dates otherwise.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                fecha_inicial = xPERIODO.FechaCorteInicial
                fecha_final = xPERIODO.FechaCorteFinal
            Else
                fecha_inicial = xPERIODO.FechaInicial
                fecha_final = xPERIODO.FechaFinal
            End If

            ' A last movement inside the window moves its start forward, as in the other day
            ' counts.
            If xTRABAJADOR.FechaUltimoMov >= fecha_inicial And xTRABAJADOR.FechaUltimoMov <= fecha_final Then
                fecha_inicial = xTRABAJADOR.FechaUltimoMov
            End If

            'Pago pendiente de vacaciones anteriores.

            Dim xfiltrovacant As String = "(CLAVE_TRABAJADOR = '" & xTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(fecha >= '" & Format(fecha_inicial, "dd/MM/yyyy") & "' and " & _
                                            "fecha <='" & Format(fecha_final, "dd/MM/yyyy") & "') and " & _
                                            "(CLAVE_AUSENTISMO ='V')"

            ' Rows dated in the window count as days. Both calculated branches subtract this count
            ' from DNOM, but a captured DNOM keeps its value.
            vacacionesantnoproc = gdtVACACIONESPERANT.Select(xfiltrovacant)

            diasanvno = vacacionesantnoproc.Length

            ' A captured DNOM also overwrites DVIG.TOTAL with the same CAP1, so the two concepts
            ' agree and the count of earlier-period rows is ignored.
            If xCONCEPTOS("DNOM").capturado = True Then
                xCONCEPTOS("DNOM").TOTAL = xCONCEPTOS("DNOM").CAP1
                xCONCEPTOS("DVIG").TOTAL = xCONCEPTOS("DNOM").CAP1
            Else
                ' With PagoVigencia "SI", the count is worker days minus window vacation days,
                ' plus SEPD. For example, DiasTrabajados 7, DVAC.CAP1 2, SEPD 1 and no
                ' earlier-period rows give 7 - 2 = 5, then 5 - (0 + 0) + 1 = 6, since AUSTOT and
                ' DDIV are both 0 on this path.
                If gPARAMS02.PagoVigencia = "SI" Then
                    xCONCEPTOS("DNOM").TOTAL = xTRABAJADOR.DiasTrabajados - xCONCEPTOS("DVAC").CAP1
                    DVIG = xCONCEPTOS("DNOM").TOTAL
                    xCONCEPTOS("DNOM").TOTAL = DVIG - (AUSTOT + DDIV) + xCONCEPTOS("SEPD").TOTAL
                    ' Earlier-period rows are taken off last, and a negative result is floored at
                    ' 0 further down.
                    xCONCEPTOS("DNOM").TOTAL -= diasanvno
                Else
                    ' Any PagoVigencia other than "SI" lands in this branch.
                    Dim diastrab As Double = 0
                    ' For a category starting with "S" whose DVIG already exceeds 6, working days
                    ' become 6 plus SEPD. Otherwise they are the worker's own days plus SEPD. DVIG
                    ' must therefore be set before this runs.
                    If (Mid(xPERIODO.Categoria, 1, 1) = "S") And xCONCEPTOS("DVIG").TOTAL > 6 Then
                        diastrab = 6 + xCONCEPTOS("SEPD").TOTAL
                    Else
                        diastrab = xTRABAJADOR.DiasTrabajados + xCONCEPTOS("SEPD").TOTAL
                    End If
                    ' DVA holds the days taken off the working days: the window vacation count
                    ' DVAC.CAP1 plus DIASC.
                    Dim DVA As Double = 0
                    'El calculo debe de hacerse a partir del total de dias trabajados

                    DVA = xCONCEPTOS("DVAC").CAP1 + xCONCEPTOS("DIASC").TOTAL

                    DDIV = xCONCEPTOS("DIASF").TOTAL + xCONCEPTOS("DINCAP").TOTAL + xCONCEPTOS("DIASM").TOTAL + _
                   xCONCEPTOS("DIAST").TOTAL + xCONCEPTOS("DIASO").TOTAL + xCONCEPTOS("DIASP").TOTAL + _
                   xCONCEPTOS("DIASR").TOTAL + xCONCEPTOS("DIASS").TOTAL

                    ' Example for an "S" category: DVIG 7, SEPD 1, DVAC.CAP1 2 and DIASC 1 give
                    ' diastrab 6 + 1 = 7, DVA 3 and DNOM 4.
                    xCONCEPTOS("DNOM").TOTAL = diastrab - DVA


                    ' A category starting with "S" never gets more than 6 days here, even when
                    ' SEPD pushed diastrab above 6; 6 + 1 - 0 = 7 becomes 6.
                    If (Mid(xPERIODO.Categoria, 1, 1) = "S") And xCONCEPTOS("DNOM").TOTAL > 6 Then
                        xCONCEPTOS("DNOM").TOTAL = 6
                    End If


                    ' This first floor at 0 comes before DVIG may copy DNOM, so DVIG never
                    ' receives a negative value from this path.
                    If xCONCEPTOS("DNOM").TOTAL < 0 Then
                        xCONCEPTOS("DNOM").TOTAL = 0
                    End If

                    ''Ausentismos
                    xCONCEPTOS("DIASF").CAP1 = xCONCEPTOS("DIASF").TOTAL
                    ' Mirroring TOTAL into CAP1 matters later: c_DINCAP_DiasIncapacidad treats a
                    ' non-zero CAP1 as given and copies it back into TOTAL on a later run.
                    xCONCEPTOS("DINCAP").CAP1 = xCONCEPTOS("DINCAP").TOTAL
                    xCONCEPTOS("DIASM").CAP1 = xCONCEPTOS("DIASM").TOTAL
                    xCONCEPTOS("DIAST").CAP1 = xCONCEPTOS("DIAST").TOTAL
                    xCONCEPTOS("DIASO").CAP1 = xCONCEPTOS("DIASO").TOTAL
                    xCONCEPTOS("DIASP").CAP1 = xCONCEPTOS("DIASP").TOTAL
                    xCONCEPTOS("DIASR").CAP1 = xCONCEPTOS("DIASR").TOTAL
                    xCONCEPTOS("DIASS").CAP1 = xCONCEPTOS("DIASS").TOTAL
                    ' DAUS.CAP1 sums DIASF, DIASO, DIASP, DIASR, DIASS and DIASJ, leaving out
                    ' DINCAP, DIASM and DIAST. DIASJ's CAP1 is read as it stands, because it is
                    ' not mirrored above.
                    xCONCEPTOS("DAUS").CAP1 = xCONCEPTOS("DIASF").CAP1 + xCONCEPTOS("DIASO").CAP1 + xCONCEPTOS("DIASP").CAP1 + _
                                            xCONCEPTOS("DIASR").CAP1 + xCONCEPTOS("DIASS").CAP1 + xCONCEPTOS("DIASJ").CAP1

                    ' DAUS.TOTAL sums the TOTALs of the same six concepts. c_SEPD_SeptimoDia and
                    ' c_DAUS_DiasAusentismos also write DAUS.TOTAL, so whichever runs last sets
                    ' it.
                    xCONCEPTOS("DAUS").TOTAL = xCONCEPTOS("DIASF").TOTAL + xCONCEPTOS("DIASO").TOTAL + xCONCEPTOS("DIASP").TOTAL + _
                    xCONCEPTOS("DIASR").TOTAL + xCONCEPTOS("DIASS").TOTAL + xCONCEPTOS("DIASJ").TOTAL

                    ' Only the exact value "NO" links DVIG and DNOM: a captured DVIG replaces
                    ' DNOM, and otherwise DVIG takes the DNOM just computed. This happens before
                    ' the earlier-period subtraction, so DVIG does not reflect those days.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If xCONCEPTOS("DVIG").Capturado = True Then
                            xCONCEPTOS("DNOM").TOTAL = xCONCEPTOS("DVIG").TOTAL
                        Else
                            xCONCEPTOS("DVIG").TOTAL = xCONCEPTOS("DNOM").TOTAL
                        End If

                    End If
                    xCONCEPTOS("DNOM").TOTAL -= diasanvno

                End If

                ' The final floor at 0 covers both calculated paths, because the earlier-period
                ' count can exceed the days left.
                If xCONCEPTOS("DNOM").TOTAL < 0 Then
                    xCONCEPTOS("DNOM").TOTAL = 0
                End If

            End If
        Catch ex As Exception
            ' The worker key in the message identifies which worker failed, and the run goes on
            ' with whatever was written.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "49 PREVISION SOCIAL"
    ''' <summary>
    ''' Sums into 49 the TOTAL of every concept whose trimmed key appears in the comma list
    ''' gPARAMS02.ConceptosPrevisionSocial and whose type is "P". EX49 is then that sum plus the
    ''' EXENTO of concept 45. Each concept's current TOTAL is used, so listed concepts must already
    ''' be calculated for the sum to be complete.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_ _
         (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim xTRABAJADOR As Calculo.CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xcriterio1 As String
            Dim xPer_Na As Integer
            Dim xUdia As Double
            Dim xUmes As Double
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xCONCEPTO As CLS_CONCEPTO

            ' CInt rounds to the nearest whole number, with halves going to the even one, so DNOM
            ' 6 plus DPEND 0.5 gives 6.
            xPer_Na = CInt(xCONCEPTOS("DNOM").TOTAL + xCONCEPTOS("DPEND").TOTAL)
            xUdia = gPARAMS02.UMA_Diario
            xUmes = xUdia * xPer_Na

            ' Decimal.Truncate drops the fraction toward zero; a daily amount of 100.25 over 7
            ' days is 701.75 and becomes 701.
            xUmes = CDbl(Decimal.Truncate(CDec(xUmes)))

            ' The reset before summing keeps repeated runs over the same collection from adding
            ' onto an old total.
            xCONCEPTOS("49").TOTAL = 0
            For Each xCONCEPTO In mCONCEPTOS
                ' Spaces are stripped from the parameter list before the match, so "01, 05"
                ' becomes ",01,05,". A key 05, wrapped as ",05,", then matches.
                xcriterio1 = "," & xCONCEPTO.Clave.Trim & ","
                ' InStr returns a position, and "And" with a Boolean works bitwise, giving
                ' non-zero only when the key is found and the type is "P". Key and list are
                ' wrapped in commas, so only a whole listed key matches.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", xcriterio1) And xCONCEPTO.TIPOCONCEPTO.Trim = "P" Then
                    xCONCEPTOS("49").TOTAL += xCONCEPTO.TOTAL
                End If
            Next
            ' EX49 adds the EXENTO part of 45 to the finished sum; a 49 of 500 and a 45 EXENTO of
            ' 120 give 620.
            xCONCEPTOS("EX49").TOTAL = xCONCEPTOS("49").TOTAL + xCONCEPTOS("45").EXENTO
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try

    End Function

#End Region

#Region "CALCULO DE DIAS DE VACACIONES"
    ''' <summary>
    ''' Another way to fill DVAC.TOTAL, reading only the worker and the concepts. A captured DVAC
    ''' with a non-zero CAP1 copies CAP1, and a captured one with CAP1 0 leaves TOTAL alone. An
    ''' uncaptured one takes the worker's DiasVacaciones only when it is positive. CAP1 is never
    ''' touched, so DNOM and DVIG do not see this result. c_DVAC_DiasDeVacaciones writes the same
    ''' DVAC.TOTAL, so whichever runs later decides it.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones _
    (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim ACUMULADOR As Integer = 0
            Dim xTRABAJADOR As Calculo.CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("DVAC").capturado = True Then
                If Not (xCONCEPTOS("DVAC").CAP1 = 0) Then
                    xCONCEPTOS("DVAC").total = xCONCEPTOS("DVAC").CAP1
                End If
            Else
                ACUMULADOR = xTRABAJADOR.DiasVacaciones
                ' A zero or negative count is not written, so a TOTAL already in place survives.
                If ACUMULADOR > 0 Then
                    xCONCEPTOS("DVAC").total = ACUMULADOR
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function
#End Region

#Region "CALCULO DE DIAS TRABAJADOS"
    ''' <summary>
    ''' Computes DVIG. A captured value copies CAP1. Otherwise the count is worker days minus
    ''' DVAC.CAP1, DIASC, DIASX and DPXP, then adjusted for absences when PagoVigencia is "NO". It
    ''' is further reduced by window vacation rows when DVAC is captured, and floored at 0.
    ''' c_DNOM_DiasDeNomina reads DVIG for "S" categories and may overwrite it, so the order of the
    ''' two calls matters.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados _
        (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim xVACACIONES As Double = 0
        Dim xAUSENTISMO As Double = 0

        Try
            Dim xTRABAJADOR As Calculo.CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim fecha_inicial As Date
            Dim fecha_final As Date
            Dim xfiltro As String
            Dim vacaciones() As DataRow
            Dim diasvac As Integer
            Dim diasanv As Integer

            'CALCULO DE DIAS VIGENCIA
            If xCONCEPTOS("DVIG").capturado = True Then
                xCONCEPTOS("DVIG").TOTAL = xCONCEPTOS("DVIG").CAP1
            Else

                'VACACIONES
                xVACACIONES = xCONCEPTOS("DVAC").CAP1 + xCONCEPTOS("DIASC").TOTAL + xCONCEPTOS("DIASX").TOTAL + xCONCEPTOS("DPXP").TOTAL

                ' The absence total covers eight concepts including DINCAP, unlike DAUS, which
                ' includes DIASJ instead.
                xAUSENTISMO = xCONCEPTOS("DIASF").TOTAL + xCONCEPTOS("DINCAP").TOTAL + xCONCEPTOS("DIASM").TOTAL + _
                            xCONCEPTOS("DIAST").TOTAL + xCONCEPTOS("DIASO").TOTAL + xCONCEPTOS("DIASP").TOTAL + _
                            xCONCEPTOS("DIASR").TOTAL + xCONCEPTOS("DIASS").TOTAL

                ' Example: DiasTrabajados 15, DVAC.CAP1 2, DIASC 1, DIASX 0 and DPXP 0 give 12
                ' before absences.
                xCONCEPTOS("DVIG").TOTAL = xTRABAJADOR.DiasTrabajados - xVACACIONES

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With PagoVigencia "NO": a category starting with "S" and 6 or more absence
                    ' days keeps the figure, one starting with "Q" and 15 or more is set to 15,
                    ' and every other case subtracts the absences. Continuing the example, a "Q"
                    ' category with 3 absence days ends at 9, and with 16 days at 15.
                    If Mid(xPERIODO.Categoria.Trim, 1, 1) = "S" And xAUSENTISMO >= 6 Then
                        'Nothing
                    ElseIf Mid(xPERIODO.Categoria.Trim, 1, 1) = "Q" And xAUSENTISMO >= 15 Then
                        xCONCEPTOS("DVIG").TOTAL = 15
                    Else
                        xCONCEPTOS("DVIG").TOTAL -= xAUSENTISMO
                    End If
                End If

                diasanv = 0

                ' The window is chosen as in c_DVAC_DiasDeVacaciones, including moving its start
                ' to a last movement inside it.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fecha_inicial = xPERIODO.FechaCorteInicial
                    fecha_final = xPERIODO.FechaCorteFinal
                Else
                    fecha_inicial = xPERIODO.FechaInicial
                    fecha_final = xPERIODO.FechaFinal
                End If

                If xTRABAJADOR.FechaUltimoMov >= fecha_inicial And xTRABAJADOR.FechaUltimoMov <= fecha_final Then
                    fecha_inicial = xTRABAJADOR.FechaUltimoMov
                End If

                xfiltro = "(CLAVE_TRABAJADOR = '" & xTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(fecha >= '" & Format(fecha_inicial, "dd/MM/yyyy") & "' and " & _
                                            "fecha <='" & Format(fecha_final, "dd/MM/yyyy") & "') and " & _
                                            "(CLAVE_AUSENTISMO ='V')"

                ' This filter matches the one c_DVAC_DiasDeVacaciones uses for DVAC.CAP1. In the
                ' non-captured case that same count was already taken off through DVAC.CAP1 above.
                vacaciones = gdtVACACIONES.Select(xfiltro)

                diasvac = vacaciones.Length

                ' With a captured DVAC, vacation rows dated in the window are subtracted after the
                ' absence rules, so even the fixed 15 of a "Q" category is reduced by them.
                If xCONCEPTOS("DVAC").CAPTURADO Then
                    xCONCEPTOS("DVIG").TOTAL -= diasvac
                End If

                ' Floor at 0, since the window count can push a small figure or the fixed 15 below
                ' zero.
                If xCONCEPTOS("DVIG").TOTAL < 0 Then
                    xCONCEPTOS("DVIG").TOTAL = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
#End Region

#Region "CALCULO DE DIAS DE INCAPACIDAD"
#Region "CALCULO DE SEPTIMOS DIAS"
    ''' <summary>
    ''' When SEPD is not captured, sets its CAP1 and TOTAL to 1. If PagoVigencia is "NO" and
    ''' DAUS.TOTAL is under 7, each day concept with at least one day becomes a money concept worth
    ''' the days times SueldoDiario, with gravado equal to TOTAL and EXENTO 0. The amount is
    ''' negative for DIASF, DIASJ, DIASM, DIAST, DIASO, DIASP, DIASR and DIASS, and positive for
    ''' DIASC and DIASX. DAUS is then rebuilt. DNOM reads SEPD afterwards.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia _
    (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim media_jornada As Double
        Dim ACUMULADOR As Double = 0
        Dim nominaemp As Object

        Try

            Dim xTRABAJADOR As Calculo.CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' With media_jornada at 1, days times it is just the day count, which is then passed
            ' through TruncaDecimalesDos with 2.
            media_jornada = 1

            xCONCEPTOS("SEPD").TOTAL = 0

            If gPARAMS02.PagoVigencia = "NO" Then
                nominaemp = 1
            Else
                nominaemp = 1
            End If

            ' A captured SEPD skips all the money concepts below, so they keep their earlier
            ' values.
            If xCONCEPTOS("SEPD").CAPTURADO Then
                xCONCEPTOS("SEPD").TOTAL = xCONCEPTOS("SEPD").CAP1
            Else
                xCONCEPTOS("SEPD").CAP1 = 1
                xCONCEPTOS("SEPD").TOTAL = 1

                ' Money concepts are written only when PagoVigencia is "NO" and DAUS.TOTAL is
                ' under 7. With 7 or more absence days, none of them is written.
                If gPARAMS02.PagoVigencia = "NO" And xCONCEPTOS("DAUS").TOTAL < 7 Then
                    If xCONCEPTOS("DIASF").TOTAL >= 1 Then

                        ' Example: DIASF 2 and SueldoDiario 300 give 02A a cap1 of 2, a TOTAL of
                        ' -600 and a gravado of -600.
                        ACUMULADOR = xCONCEPTOS("DIASF").TOTAL * media_jornada
                        ACUMULADOR = Calculo.CLS_TRABAJADORc.TruncaDecimalesDos(ACUMULADOR, 2)
                        xCONCEPTOS("02A").cap1 = xCONCEPTOS("DIASF").TOTAL
                        xCONCEPTOS("02A").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1
                        xCONCEPTOS("02A").exento = 0
                        xCONCEPTOS("02A").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1

                    End If

                    If xCONCEPTOS("DIASJ").TOTAL >= 1 Then

                        ACUMULADOR = xCONCEPTOS("DIASJ").TOTAL * media_jornada
                        ACUMULADOR = Calculo.CLS_TRABAJADORc.TruncaDecimalesDos(ACUMULADOR, 2)
                        xCONCEPTOS("02L").cap1 = xCONCEPTOS("DIASJ").TOTAL
                        xCONCEPTOS("02L").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1
                        xCONCEPTOS("02L").exento = 0
                        xCONCEPTOS("02L").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1

                    End If


                    If xCONCEPTOS("DIASM").TOTAL >= 1 Then

                        ACUMULADOR = xCONCEPTOS("DIASM").TOTAL * media_jornada
                        ACUMULADOR = Calculo.CLS_TRABAJADORc.TruncaDecimalesDos(ACUMULADOR, 2)
                        xCONCEPTOS("02C").cap1 = xCONCEPTOS("DIASM").TOTAL
                        xCONCEPTOS("02C").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1
                        xCONCEPTOS("02C").exento = 0
                        xCONCEPTOS("02C").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1

                    End If


                    If xCONCEPTOS("DIAST").TOTAL >= 1 Then

                        ACUMULADOR = xCONCEPTOS("DIAST").TOTAL * media_jornada
                        ACUMULADOR = Calculo.CLS_TRABAJADORc.TruncaDecimalesDos(ACUMULADOR, 2)
                        xCONCEPTOS("02D").cap1 = xCONCEPTOS("DIAST").TOTAL
                        xCONCEPTOS("02D").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1
                        xCONCEPTOS("02D").exento = 0
                        xCONCEPTOS("02D").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1

                    End If


                    If xCONCEPTOS("DIASO").TOTAL >= 1 Then

                        ' DIASO skips the media_jornada factor and TruncaDecimalesDos, unlike most
                        ' concepts here.
                        ACUMULADOR = xCONCEPTOS("DIASO").TOTAL
                        xCONCEPTOS("02E").cap1 = xCONCEPTOS("DIASO").TOTAL
                        xCONCEPTOS("02E").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1
                        xCONCEPTOS("02E").exento = 0
                        xCONCEPTOS("02E").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1

                    End If

                    If xCONCEPTOS("DIASP").TOTAL >= 1 Then

                        ACUMULADOR = xCONCEPTOS("DIASP").TOTAL * media_jornada
                        ACUMULADOR = Calculo.CLS_TRABAJADORc.TruncaDecimalesDos(ACUMULADOR, 2)
                        xCONCEPTOS("02F").cap1 = xCONCEPTOS("DIASP").TOTAL
                        xCONCEPTOS("02F").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1
                        xCONCEPTOS("02F").exento = 0
                        xCONCEPTOS("02F").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1

                    End If

                    If xCONCEPTOS("DIASR").TOTAL >= 1 Then

                        ACUMULADOR = xCONCEPTOS("DIASR").TOTAL * media_jornada
                        ACUMULADOR = Calculo.CLS_TRABAJADORc.TruncaDecimalesDos(ACUMULADOR, 2)
                        xCONCEPTOS("02G").cap1 = xCONCEPTOS("DIASR").TOTAL
                        xCONCEPTOS("02G").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1
                        xCONCEPTOS("02G").exento = 0
                        xCONCEPTOS("02G").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1

                    End If

                    If xCONCEPTOS("DIASS").TOTAL >= 1 Then

                        ACUMULADOR = xCONCEPTOS("DIASS").TOTAL * media_jornada
                        ACUMULADOR = Calculo.CLS_TRABAJADORc.TruncaDecimalesDos(ACUMULADOR, 2)
                        xCONCEPTOS("02H").cap1 = xCONCEPTOS("DIASS").TOTAL
                        xCONCEPTOS("02H").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1
                        xCONCEPTOS("02H").exento = 0
                        xCONCEPTOS("02H").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario) * -1

                    End If

                    ' DIASC is stored positive, so 02I adds pay instead of deducting it. Like
                    ' DIASO, it skips truncation.
                    If xCONCEPTOS("DIASC").TOTAL >= 1 Then

                        ACUMULADOR = xCONCEPTOS("DIASC").TOTAL
                        xCONCEPTOS("02I").cap1 = xCONCEPTOS("DIASC").TOTAL
                        xCONCEPTOS("02I").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario)
                        xCONCEPTOS("02I").exento = 0
                        xCONCEPTOS("02I").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario)

                    End If

                    ' DIASX also yields a positive amount, stored in 02J.
                    If xCONCEPTOS("DIASX").TOTAL >= 1 Then

                        ACUMULADOR = xCONCEPTOS("DIASX").TOTAL * media_jornada
                        ACUMULADOR = Calculo.CLS_TRABAJADORc.TruncaDecimalesDos(ACUMULADOR, 2)
                        xCONCEPTOS("02J").cap1 = xCONCEPTOS("DIASX").TOTAL
                        xCONCEPTOS("02J").TOTAL = (ACUMULADOR * mTRABAJADOR.SueldoDiario)
                        xCONCEPTOS("02J").exento = 0
                        xCONCEPTOS("02J").gravado = (ACUMULADOR * mTRABAJADOR.SueldoDiario)

                    End If

                    If gPARAMS02.PagoVigencia = "NO" And xCONCEPTOS("DAUS").TOTAL < 7 Then

                        ' DAUS is rebuilt from DIASF, DIASM, DIAST, DIASO, DIASP, DIASR, DIASS and
                        ' DIASJ, leaving out DINCAP. This replaces any DAUS total written by
                        ' c_DNOM_DiasDeNomina or c_DAUS_DiasAusentismos.
                        xCONCEPTOS("DAUS").TOTAL = xCONCEPTOS("DIASF").TOTAL + _
                            xCONCEPTOS("DIASM").TOTAL + xCONCEPTOS("DIAST").TOTAL + _
                            xCONCEPTOS("DIASO").TOTAL + xCONCEPTOS("DIASP").TOTAL + _
                            xCONCEPTOS("DIASR").TOTAL + xCONCEPTOS("DIASS").TOTAL + xCONCEPTOS("DIASJ").TOTAL

                    End If

                End If

            End If

        Catch ex As Exception
            ' Money concepts written before the failure stay in the collection.
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
#End Region


#Region "CALCULO DE DIAS DE AUSENTISMO"
    ''' <summary>
    ''' DAUS.TOTAL takes CAP1 when DAUS is captured or CAP1 is non-zero, and otherwise the worker's
    ''' DiasAusentismo. c_SEPD_SeptimoDia compares DAUS.TOTAL with 7, so when this runs first it
    ''' decides whether those money concepts are made.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos _
        (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim xTRABAJADOR As Calculo.CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The condition reads as (cap1 = 0) = False, which is true for any non-zero CAP1. A
            ' CAP1 of 3 with CAPTURADO False still copies 3.
            If xCONCEPTOS("DAUS").cap1 = 0 = False Or xCONCEPTOS("DAUS").CAPTURADO Then
                xCONCEPTOS("DAUS").TOTAL = xCONCEPTOS("DAUS").CAP1
            Else
                xCONCEPTOS("DAUS").TOTAL = xTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
#End Region


#Region "CALCULO DE DIAS DE PERMISO ESPECIAL"
    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated from the period's FechaInicial to its
    ''' FechaFinal, one day per row, and stores the count in DPE.TOTAL. Cut dates and the last
    ''' movement play no part here.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial _
        (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim xTRABAJADOR As Calculo.CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim total_dias As Integer
            Dim xdtausentismo As System.Data.DataTable
            Dim xfiltro As String
            Dim aux() As System.Data.DataRow



            xdtausentismo = xTRABAJADOR.GetAusentismos

            ' When GetAusentismos returns Nothing, total_dias keeps its Integer default of 0, so
            ' DPE is set to 0.
            If Not xdtausentismo Is Nothing Then

                ' Dates use the #MM/dd/yyyy# literal form of DataTable expressions, month first,
                ' unlike the quoted dd/MM/yyyy text in the vacation filters. Both ends are
                ' inclusive.
                xfiltro = "(fecha_ausentismo>=#" & Format(xPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format((xPERIODO.FechaFinal), "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                aux = xdtausentismo.Select(xfiltro)

                total_dias = aux.Length

            End If


            xCONCEPTOS("DPE").TOTAL = total_dias

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
#End Region

#Region "CALCULO DE DIAS DE DESCANSO"
    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC.TOTAL with no captured-value check, so any
    ''' entered value is replaced.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso _
        (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            xCONCEPTOS("DDESC").TOTAL = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CALCULO DE DIAS DE INCAPACIDAD"
    ''' <summary>
    ''' Follows the same rule as c_DAUS_DiasAusentismos: a captured or non-zero CAP1 wins, and
    ''' otherwise the worker's DiasIncapacidad is used. After c_DNOM_DiasDeNomina has mirrored TOTAL
    ''' into CAP1, a non-zero value is kept on a later run.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad _
        (ByVal mTRABAJADOR As Calculo.CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("DINCAP").cap1 = 0 = False Or xCONCEPTOS("DINCAP").CAPTURADO Then
                xCONCEPTOS("DINCAP").TOTAL = xCONCEPTOS("DINCAP").CAP1
            Else
                xCONCEPTOS("DINCAP").TOTAL = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region


#End Region


#End Region

End Class
