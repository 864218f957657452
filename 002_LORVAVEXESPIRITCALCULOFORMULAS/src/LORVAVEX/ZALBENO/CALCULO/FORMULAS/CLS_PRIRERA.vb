' Computes payroll concept values for one worker and one period, and writes the results into the
' Total and Cap1 fields of named entries in the shared concept collection instead of returning
' them, so the functions return nothing useful. Global parameters in gPARAMS02 choose the
' branches, mainly PagoVigencia ("SI" or "NO") and the cut types that set which period dates bound
' a lookup, while global data tables supply absence, vacation, rate and factor rows. The methods
' depend on each other through the collection: DVIG reads DVAC, DNOM and SEPD read each other,
' EXEN reads 49, EXDED reads EXEN, and the provisions read DAUS, DNOM, SEPD and DPEND. The caller
' must therefore run them in an order that fills those inputs first. Errors are shown in a message
' box and swallowed, and the affected totals keep whatever was last written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    ''' <summary>
    ''' funciones para conceptos generales
    ''' </summary>
    Partial Public Class CLS_PRIRERA
        Implements I_FORMULARIO

        ''' <summary>
        ''' obtiene los dias descanso x vacaciones
        ''' </summary>
        Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Counts rows of type X in the absence table for the worker inside the period window
            ' and stores the count in DIASX. When PagoVigencia is anything other than "NO",
            ' DIASX.Total is left untouched.
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim strFilter As String
            Dim drEMPs() As DataRow
            Dim dRESULT As Integer
            Dim cPERIODO As CLS_PERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc

            Dim dtFECHA_INICIAL As Date
            Dim dtFECHA_FINAL As Date

            Try
                cTRABAJADOR = mTRABAJADOR
                miCONCEPTOs = mCONCEPTOS
                cPERIODO = mPERIODO

                dRESULT = 0

                ' A captured concept takes its typed value from Cap1 and skips the calculation.
                ' Several methods below open with this same pattern.
                If miCONCEPTOs.Item("DIASX").Capturado Then
                    miCONCEPTOs.Item("DIASX").Total = miCONCEPTOs.Item("DIASX").Cap1
                    Exit Function
                End If

                '   verificar si se paga la vigencia
                If gPARAMS02.PagoVigencia = "NO" Then
                    '       obtener el tipo de corte
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        '           corte administrativo
                        dtFECHA_INICIAL = cPERIODO.FechaCorteInicial
                        ' Cut type "A" bounds the search by the period's cut dates. Any other
                        ' value uses the period's own start and end dates.
                        dtFECHA_FINAL = cPERIODO.FechaCorteFinal
                    Else
                        dtFECHA_INICIAL = cPERIODO.FechaInicial
                        dtFECHA_FINAL = cPERIODO.FechaFinal
                    End If
                    ' If the worker's last movement falls inside the window, days are counted only
                    ' from that date. For example, with a window from day 1 to day 15 and a
                    ' movement on day 10, days 10 through 15 are searched.
                    If cTRABAJADOR.FechaUltimoMov >= dtFECHA_INICIAL And cTRABAJADOR.FechaUltimoMov <= dtFECHA_FINAL Then dtFECHA_INICIAL = cTRABAJADOR.FechaUltimoMov

                    ' Both date bounds are inclusive and the worker key is trimmed. Each matching
                    ' row adds one day, so two rows on the same date count twice.
                    strFilter = "(cve146='" & cTRABAJADOR.Clave.Trim _
                                & "') and (fha194>='" & Format(dtFECHA_INICIAL, "dd/MM/yyyy") _
                                & "' and fha194<='" & Format(dtFECHA_FINAL, "dd/MM/yyyy") _
                                & "') and (tipo ='X')"
                    drEMPs = gdtAUSENTISMOSc.Select(strFilter)

                    dRESULT = drEMPs.Length
                    miCONCEPTOs.Item("DIASX").Total = dRESULT
                End If

            Catch ex As Exception
                ' The exception is only displayed, and DIASX keeps whatever Total it already had.
                System.Windows.Forms.MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' obtiene los dias de vacaciones
        ''' </summary>
        Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Does the same count as DIASX but over the vacation table with absence key V, and
            ' stores it in DVAC. Unlike DIASX, it runs whatever the value of PagoVigencia.
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim strFilter As String
            Dim drEMPs() As DataRow
            Dim dRESULT As Integer
            Dim cPERIODO As CLS_PERIODO
            Dim cTRABAJADOR As CLS_TRABAJADORc

            Dim dtFECHA_INICIAL As Date
            Dim dtFECHA_FINAL As Date

            Try
                cTRABAJADOR = mTRABAJADOR
                miCONCEPTOs = mCONCEPTOS
                cPERIODO = mPERIODO

                dRESULT = 0

                If miCONCEPTOs.Item("DVAC").Capturado Then
                    miCONCEPTOs.Item("DVAC").Total = miCONCEPTOs.Item("DVAC").Cap1
                    Exit Function
                End If

                '       obtener el tipo de corte
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    '           corte administrativo
                    dtFECHA_INICIAL = cPERIODO.FechaCorteInicial
                    ' Reads TipoCorteVacaciones, which is a separate setting from the absence cut
                    ' type, so the vacation and absence counts can use different windows.
                    dtFECHA_FINAL = cPERIODO.FechaCorteFinal
                Else
                    dtFECHA_INICIAL = cPERIODO.FechaInicial
                    dtFECHA_FINAL = cPERIODO.FechaFinal
                End If
                ' Applies the same rule as DIASX: a last movement inside the window moves the
                ' start forward to that date.
                If cTRABAJADOR.FechaUltimoMov >= dtFECHA_INICIAL And cTRABAJADOR.FechaUltimoMov <= dtFECHA_FINAL Then dtFECHA_INICIAL = cTRABAJADOR.FechaUltimoMov

                strFilter = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim & "') " _
                            & "and (FECHA>='" & Format(dtFECHA_INICIAL, "dd/MM/yyyy") & "' " _
                            & "and FECHA<='" & Format(dtFECHA_FINAL, "dd/MM/yyyy") & "') " _
                            & "and (CLAVE_AUSENTISMO ='V')"
                drEMPs = gdtVACACIONES.Select(strFilter)

                ' Each matching row counts as one vacation day.
                dRESULT = drEMPs.Length
                miCONCEPTOs.Item("DVAC").Total = dRESULT

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' obtiene la cantidad de dias en vigencia
        ''' </summary>
        Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Derives DVIG as worked days minus vacation-like days. A special case applies to "Q"
            ' periods, and the result is floored at zero.
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO

            Dim dVAC As Double = 0
            Dim dINASIS As Double = 0

            Try
                cTRABAJADOR = mTRABAJADOR
                cPERIODO = mPERIODO
                miCONCEPTOs = mCONCEPTOS

                If miCONCEPTOs.Item("DVIG").Capturado Then
                    miCONCEPTOs.Item("DVIG").Total = miCONCEPTOs.Item("DVIG").Cap1
                    Exit Function
                End If
                ' DVAC, DIASC and DPXP must already hold their totals for this period, so DVAC has
                ' to be computed before this method runs.
                dVAC = miCONCEPTOs.Item("DVAC").Total + miCONCEPTOs.Item("DIASC").Total + miCONCEPTOs.Item("DPXP").Total
                dINASIS = miCONCEPTOs.Item("DIASF").Total + miCONCEPTOs.Item("DIASO").Total + miCONCEPTOs.Item("DIASP").Total + miCONCEPTOs.Item("DIASR").Total + miCONCEPTOs.Item("DIASS").Total
                ' Example: DiasTrabajados 15, DVAC 3, DIASC 1 and DPXP 0 give 15 − 4 = 11.
                miCONCEPTOs.Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - dVAC
                '   VERIFICAR SI SE PAGA LA VIGENCIA
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Only when PagoVigencia is "NO", a period category starting with "Q" combined
                    ' with 15 or more days across the five absence totals replaces the subtraction
                    ' with a fixed 15.
                    If Mid(cPERIODO.Categoria, 1, 1) = "Q" And dINASIS >= 15 Then miCONCEPTOs.Item("DVIG").Total = 15
                End If

                ' A negative result, for example from more vacation days than worked days, is
                ' clamped to 0.
                If miCONCEPTOs.Item("DVIG").Total < 0 Then miCONCEPTOs.Item("DVIG").Total = 0

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' obtiene la cantidad de dias en nomina
        ''' </summary>
        Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Derives DNOM, the payroll days, in one of two modes chosen by PagoVigencia. When NO
            ' is used, the method also refreshes the absence Cap1 values and DAUS.
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO

            Dim dVAC As Double = 0#
            Dim dINASIS As Double = 0#
            Dim dNOM As Double = 0#

            Try
                cTRABAJADOR = mTRABAJADOR
                cPERIODO = mPERIODO
                miCONCEPTOs = mCONCEPTOS

                If miCONCEPTOs.Item("DNOM").Capturado Then
                    miCONCEPTOs.Item("DNOM").Total = miCONCEPTOs.Item("DNOM").Cap1
                    ' A captured DNOM also overrides DVIG with the same value so the two stay
                    ' equal.
                    miCONCEPTOs.Item("DVIG").Total = miCONCEPTOs.Item("DNOM").Cap1
                    Exit Function
                End If

                ' When DVIG is captured, DNOM mirrors DVIG.Total. That total equals Cap1 only if
                ' the DVIG method has already run.
                If miCONCEPTOs.Item("DVIG").Capturado Then
                    miCONCEPTOs.Item("DNOM").Total = miCONCEPTOs.Item("DVIG").Total
                    Exit Function
                End If
                ' At this point dVAC and dINASIS still hold their initial zero. The result is
                ' therefore DiasTrabajados minus DVAC plus SEPD.Total.
                If gPARAMS02.PagoVigencia = "SI" Then
                    miCONCEPTOs.Item("DNOM").Total = cTRABAJADOR.DiasTrabajados - miCONCEPTOs.Item("DVAC").Total
                    dNOM = miCONCEPTOs.Item("DNOM").Total
                    miCONCEPTOs.Item("DNOM").Total = dNOM - (dVAC + dINASIS) + miCONCEPTOs.Item("SEPD").Total
                Else
                    ' This branch covers any PagoVigencia value other than "SI". Example:
                    ' DiasTrabajados 15 and SEPD 2.5 give dNOM 17.5. Subtracting DVAC 2 and DIASC
                    ' 0 then leaves 15.5.
                    dNOM = cTRABAJADOR.DiasTrabajados + miCONCEPTOs.Item("SEPD").Total
                    dVAC = miCONCEPTOs.Item("DVAC").Total + miCONCEPTOs.Item("DIASC").Total
                    dINASIS = miCONCEPTOs.Item("DIASF").Total + miCONCEPTOs.Item("DINCAP").Total + miCONCEPTOs.Item("DIASM").Total + miCONCEPTOs.Item("DIAST").Total + miCONCEPTOs.Item("DIASO").Total + miCONCEPTOs.Item("DIASP").Total + miCONCEPTOs.Item("DIASR").Total + miCONCEPTOs.Item("DIASS").Total

                    miCONCEPTOs.Item("DNOM").Total = dNOM - dVAC
                    ' The intermediate value is clamped before the absences are subtracted, and it
                    ' is clamped again at the end.
                    If miCONCEPTOs.Item("DNOM").Total < 0 Then miCONCEPTOs.Item("DNOM").Total = 0

                    ' Copies each absence Total into its Cap1, so the Cap1 values match the
                    ' figures used in this calculation.
                    miCONCEPTOs.Item("DIASF").Cap1 = miCONCEPTOs.Item("DIASF").Total
                    miCONCEPTOs.Item("DINCAP").Cap1 = miCONCEPTOs.Item("DINCAP").Total
                    miCONCEPTOs.Item("DIASM").Cap1 = miCONCEPTOs.Item("DIASM").Total
                    miCONCEPTOs.Item("DIAST").Cap1 = miCONCEPTOs.Item("DIAST").Total
                    miCONCEPTOs.Item("DIASO").Cap1 = miCONCEPTOs.Item("DIASO").Total
                    miCONCEPTOs.Item("DIASP").Cap1 = miCONCEPTOs.Item("DIASP").Total
                    miCONCEPTOs.Item("DIASR").Cap1 = miCONCEPTOs.Item("DIASR").Total
                    miCONCEPTOs.Item("DIASS").Cap1 = miCONCEPTOs.Item("DIASS").Total
                    ' DAUS.Cap1 and DAUS.Total both become the sum of the eight absence concepts.
                    miCONCEPTOs.Item("DAUS").Cap1 = miCONCEPTOs.Item("DINCAP").Cap1 + miCONCEPTOs.Item("DIASM").Cap1 + miCONCEPTOs.Item("DIAST").Cap1 + miCONCEPTOs.Item("DIASF").Cap1 + miCONCEPTOs.Item("DIASO").Cap1 + miCONCEPTOs.Item("DIASP").Cap1 + miCONCEPTOs.Item("DIASR").Cap1 + miCONCEPTOs.Item("DIASS").Cap1

                    miCONCEPTOs.Item("DAUS").Total = miCONCEPTOs.Item("DINCAP").Total + miCONCEPTOs.Item("DIASM").Total + miCONCEPTOs.Item("DIAST").Total + miCONCEPTOs.Item("DIASF").Total + miCONCEPTOs.Item("DIASO").Total + miCONCEPTOs.Item("DIASP").Total + miCONCEPTOs.Item("DIASR").Total + miCONCEPTOs.Item("DIASS").Total
                    miCONCEPTOs.Item("DAUS").Total = miCONCEPTOs.Item("DIASF").Total + miCONCEPTOs.Item("DINCAP").Total + miCONCEPTOs.Item("DIASM").Total + miCONCEPTOs.Item("DIAST").Total + miCONCEPTOs.Item("DIASO").Total + miCONCEPTOs.Item("DIASP").Total + miCONCEPTOs.Item("DIASR").Total + miCONCEPTOs.Item("DIASS").Total

                    ' Continuing the example, DAUS 3 leaves DNOM at 15.5 − 3 = 12.5.
                    miCONCEPTOs.Item("DNOM").Total = miCONCEPTOs.Item("DNOM").Total - miCONCEPTOs.Item("DAUS").Total
                End If

                ' The final clamp covers both branches, so DNOM is never negative on exit.
                If miCONCEPTOs.Item("DNOM").Total < 0 Then miCONCEPTOs.Item("DNOM").Total = 0

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' obtiene la cantidad de dias en septimo dia
        ''' </summary>
        Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Sets SEPD to one sixth of the days, taking Cap1 from DNOM and Total from DVIG, and
            ' sets it to zero for 7-day periods. Because DNOM itself adds SEPD.Total, the value
            ' each method sees depends on which one runs first.
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO

            Dim odNOMMENOSSEP As Object

            Dim dEXCSEP As Integer = 0

            Try
                cTRABAJADOR = mTRABAJADOR
                cPERIODO = mPERIODO

                miCONCEPTOs = mCONCEPTOS

                If gPARAMS02.PagoVigencia = "NO" Then
                    odNOMMENOSSEP = miCONCEPTOs.Item("DNOM").Total / 6
                Else
                    odNOMMENOSSEP = miCONCEPTOs.Item("DVIG").Total / 6
                End If

                ' Example: DNOM 12 gives Cap1 2, and DVIG 15 gives Total 2.5. The division is done
                ' in floating point, so the result is not rounded.
                miCONCEPTOs.Item("SEPD").Cap1 = miCONCEPTOs.Item("DNOM").Total / 6
                miCONCEPTOs.Item("SEPD").Total = miCONCEPTOs.Item("DVIG").Total / 6

                ' A 7-day period zeroes both values, whatever the day counts are.
                If cPERIODO.Dias = 7 Then
                    miCONCEPTOs.Item("SEPD").Cap1 = 0
                    miCONCEPTOs.Item("SEPD").Total = 0
                End If

                ' DAUS is recomputed here and overwrites the value DNOM set. With "NO" it is the
                ' sum of the eight absence totals; otherwise it is fixed at 7. The IMSS and
                ' INFONAVIT provisions later subtract this DAUS.
                If gPARAMS02.PagoVigencia = "NO" Then
                    miCONCEPTOs.Item("DAUS").Total = _
                                             miCONCEPTOs.Item("DIASF").Total _
                                          + miCONCEPTOs.Item("DINCAP").Total _
                                          + miCONCEPTOs.Item("DIASM").Total _
                                          + miCONCEPTOs.Item("DIAST").Total _
                                          + miCONCEPTOs.Item("DIASO").Total _
                                          + miCONCEPTOs.Item("DIASP").Total _
                                          + miCONCEPTOs.Item("DIASR").Total _
                                          + miCONCEPTOs.Item("DIASS").Total

                Else
                    miCONCEPTOs.Item("DAUS").Total = 7
                End If

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("c_SEPD_SeptimoDia (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' obtiene los ingresos para previsiones sociales (SUELDOS + PREMIOS)
        ''' </summary>
        Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Adds the Totals of type "P" concepts whose keys appear in the comma-separated
            ' ConceptosPrevisionSocial setting into concept 49, then copies the result to EX49.
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim cCONCEPTOs As CLS_CONCEPTO
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO

            Dim StrbldrConceptosVALIDOS As String

            Dim dINGRESOS_FINALES As Integer
            Dim dmSMDF As Double
            Dim dSMDFXDIAS As Double

            Try
                cTRABAJADOR = mTRABAJADOR
                cPERIODO = mPERIODO
                miCONCEPTOs = mCONCEPTOS

                ' Assigning the Double sum to an Integer rounds halves to the nearest even number,
                ' so 12.5 becomes 12 and 13.5 becomes 14.
                dINGRESOS_FINALES = miCONCEPTOs.Item("DNOM").Total + miCONCEPTOs.Item("DPEND").Total
                dmSMDF = GetSalarioMinimo_(cTRABAJADOR, cPERIODO)

                dSMDFXDIAS = dmSMDF * dINGRESOS_FINALES
                ' Decimal.Truncate drops the fraction toward zero, so 1234.9 becomes 1234.
                dSMDFXDIAS = Convert.ToDouble(Decimal.Truncate(dSMDFXDIAS))

                ' Totals are added onto whatever 49.Total already holds, because it is not reset
                ' before the loop.
                For Each cCONCEPTOs In mCONCEPTOS
                    StrbldrConceptosVALIDOS = cCONCEPTOs.Clave.Trim & ","

                    ' InStr returns a position. Under Option Strict Off the Boolean becomes -1 or
                    ' 0, so the bitwise And is nonzero only when the key followed by a comma is
                    ' found and the type is "P". The list gets a leading and a trailing comma and
                    ' loses its blanks, so only a whole key matches, the last one included.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & StrbldrConceptosVALIDOS) And cCONCEPTOs.TipoConcepto.Trim = "P" Then
                        With miCONCEPTOs.Item("49")
                            .Total = .Total + cCONCEPTOs.Total
                        End With
                    End If
                Next

                ' EX49 is overwritten with the accumulated 49.Total.
                miCONCEPTOs.Item("EX49").Total = miCONCEPTOs.Item("49").Total
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' obtiene los ingresos exentos
        ''' </summary>
        Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Sums the Exento amounts of concepts with type "P" and a nonzero Total, plus concept
            ' 49 whatever its type, and stores the sum in EXEN.
            Dim dRET As Double
            Dim cCONCEPTOs As CLS_CONCEPTO

            Try
                dRET = 0
                For Each cCONCEPTOs In mCONCEPTOS
                    ' VB And/Or evaluate both operands. Concept 49 qualifies through the Or even
                    ' when its Total is zero. Example: a P concept with Total 500 and Exento 200,
                    ' a P concept with Total 0 and Exento 50, and concept 49 with Exento 100 give
                    ' 300.
                    If (cCONCEPTOs.TipoConcepto.Trim = "P" And cCONCEPTOs.Total <> 0) _
                    Or (cCONCEPTOs.Clave.Trim = "49") Then
                        dRET = dRET + cCONCEPTOs.Exento
                    End If
                Next
                ' Unlike concept 49, EXEN is overwritten rather than added to.
                mCONCEPTOS.Item("EXEN").Total = dRET
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' realiza el calculo de exento deducible
        ''' </summary>
        Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Try
                miCONCEPTOs = mCONCEPTOS
                ' FactorSubcidio is read as a percentage. When it is zero, EXDED and EXNDE are not
                ' written and keep their earlier values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim factorsub As Double = gPARAMS02.FactorSubcidio / 100
                    Dim EXENDEDUCIBLE As Double
                    Dim EXENNODEDUCIBLE As Double

                    ' Example: FactorSubcidio 30 and EXEN 1000 give EXDED 300 and EXNDE 700. The
                    ' two parts always add back up to EXEN.
                    EXENDEDUCIBLE = miCONCEPTOs.Item("EXEN").Total * factorsub
                    EXENNODEDUCIBLE = miCONCEPTOs.Item("EXEN").Total - EXENDEDUCIBLE

                    miCONCEPTOs.Item("EXDED").Total = EXENDEDUCIBLE
                    miCONCEPTOs.Item("EXNDE").Total = EXENNODEDUCIBLE
                End If

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' obtiene las percepciones gravadas
        ''' </summary>
        Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Resets PGR1, PGR2 and PGR3 to zero on every call.
            Dim dBSM As Double
            Dim dBPSM As Double
            Dim dPI As Double
            Try
                dBSM = 0 : dBPSM = 0 : dPI = 0
                mCONCEPTOS.Item("PGR1").Total = dBSM
                mCONCEPTOS.Item("PGR2").Total = dBPSM
                mCONCEPTOS.Item("PGR3").Total = dPI
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' obtiene la provision de imss
        ''' </summary>
        Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Builds the IMSS provision as eight rate terms, each a wage base times a day count
            ' times a percentage. It stores their sum in PIMSP and two of the terms in PROIV and
            ' PROCV.
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim ucPERIODO As CLS_PERIODO
            Dim ucTRABAJADOR As CLS_TRABAJADORc

            Dim dBSM3 As Double
            Dim dBSM As Double
            Dim dINV As Double
            Dim dEYMP As Double
            Dim dIVINFO As Double
            Dim dRET As Double
            Dim dPROV_GS As Double
            Dim dPROV_CV As Double
            Dim dPROV_IV As Double
            '------------datos
            Dim PORC_CUOTA_FIJA As Double
            Dim PORC_CUOTA_PROPIA As Double
            Dim PORC_PRESTACIONES_DINERO As Double
            Dim PORC_PATRONES As Double
            Dim PORC_PATRONES_PP As Double
            Dim PORC_INVALIDEZ_DBSM As Double
            Dim PORC_RETIRO As Double
            Dim PORC_GUARDERIAS As Double
            Dim PORC_APORTACION_ADICIONAL As Double
            Dim PORC_RIESGO As Double
            Dim PORC_SAR As Double

            Dim drIMSS() As DataRow
            Dim drIMSS0 As DataRow

            Dim TD As Integer
            Dim dDIAS_NATURALES As Integer
            Dim dTOTAL_DIAS_BIMESTRE As Integer
            Dim dTOTAL_DIAS_TRABAJADOS As Integer
            Dim dDIAS_FALTAS As Integer

            Try
                ucPERIODO = mPERIODO
                miCONCEPTOs = mCONCEPTOS
                ucTRABAJADOR = mTRABAJADOR

                Dim SM_Calc As Double
                Dim SM3_Calc As Double
                Dim SM25_Calc As Double

                ' Example: a minimum of 200 gives SM3 600 and SM25 5000, the thresholds used
                ' below.
                SM_Calc = gPARAMS02.SalarioMinimoDf
                SM25_Calc = SM_Calc * 25
                SM3_Calc = SM_Calc * 3
                ' A period category starting with "S" adds one day (TD) to the day counts.
                TD = IIf(Mid(ucPERIODO.Categoria, 1, 1) = "S", 1, 0)

                dDIAS_NATURALES = DateTime.DaysInMonth(Year(ucPERIODO.FechaInicial), Month(ucPERIODO.FechaInicial))
                dTOTAL_DIAS_BIMESTRE = 0

                ' Takes the newest rate row dated on or before now. If no row exists, every
                ' percentage stays zero.
                drIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If drIMSS.Length > 0 Then
                    drIMSS0 = drIMSS(0)
                    ' These columns are read directly, so a null value throws and ends up in the
                    ' catch. Only retiro, cvp and APINF default to 0.
                    PORC_CUOTA_FIJA = drIMSS0.Item("cfp")
                    PORC_CUOTA_PROPIA = drIMSS0.Item("cpp")
                    PORC_INVALIDEZ_DBSM = drIMSS0.Item("pdp")
                    PORC_PATRONES = drIMSS0.Item("crpp")
                    PORC_RETIRO = drIMSS0.Item("ivp")
                    PORC_GUARDERIAS = drIMSS0.Item("guard")
                    PORC_APORTACION_ADICIONAL = drIMSS0.Item("ivst")
                    PORC_SAR = IIf(Not IsDBNull(drIMSS0.Item("retiro")), drIMSS0.Item("retiro"), 0)
                    PORC_PRESTACIONES_DINERO = IIf(Not IsDBNull(drIMSS0.Item("cvp")), drIMSS0.Item("cvp"), 0)
                    PORC_PATRONES_PP = IIf(Not IsDBNull(drIMSS0.Item("APINF")), drIMSS0.Item("APINF"), 0)
                End If

                ' DAUS totals are assigned to Integers, so they are rounded. Since dDIAS_FALTAS +
                ' dTOTAL_DIAS_TRABAJADOS equals DAUS, the later terms deduct all of DAUS, while
                ' the first three deduct only DINCAP. Example: Dias 15, TD 0, DAUS 3 and DINCAP 1
                ' give 14 days for the first terms and 12 days for the rest.
                dTOTAL_DIAS_TRABAJADOS = miCONCEPTOs.Item("DAUS").Total - miCONCEPTOs.Item("DINCAP").Total
                dDIAS_FALTAS = miCONCEPTOs.Item("DINCAP").Total

                ' The risk rate comes from the first row matching the worker key, which is not
                ' trimmed here. It is 0 when no row matches.
                drIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If drIMSS.Length > 0 Then
                    drIMSS0 = drIMSS(0)
                    PORC_RIESGO = drIMSS0("RIESGO_TRABAJO")
                Else
                    PORC_RIESGO = 0
                End If

                dBSM = SM_Calc * (ucPERIODO.Dias + TD + dTOTAL_DIAS_BIMESTRE - dDIAS_FALTAS) * (PORC_CUOTA_FIJA / 100)
                ' Only the part of the integrated wage above three minimums is charged. Example: a
                ' wage of 700 against an SM3 of 600 charges 100 per day; a wage of 500 gives 0.
                If ucTRABAJADOR.SueldoIntegrado > (SM3_Calc) Then
                    dBSM3 = ((ucTRABAJADOR.SueldoIntegrado - (SM3_Calc))) * (ucPERIODO.Dias + TD + dTOTAL_DIAS_BIMESTRE - dDIAS_FALTAS) * (PORC_CUOTA_PROPIA / 100)
                Else
                    dBSM3 = 0
                End If
                dIVINFO = (ucTRABAJADOR.SueldoIntegrado) * (ucPERIODO.Dias + TD + dTOTAL_DIAS_BIMESTRE - dDIAS_FALTAS) * (PORC_INVALIDEZ_DBSM / 100)
                dINV = ucTRABAJADOR.SueldoIntegrado * (ucPERIODO.Dias + TD + dTOTAL_DIAS_BIMESTRE - (dDIAS_FALTAS)) * (PORC_PATRONES / 100)
                dEYMP = (ucTRABAJADOR.SueldoIntegrado) * (ucPERIODO.Dias + TD + dTOTAL_DIAS_BIMESTRE - (dDIAS_FALTAS + dTOTAL_DIAS_TRABAJADOS)) * (PORC_RIESGO / 100)
                ' At or above 25 minimums, the base switches from the integrated wage to SM times
                ' PORC_APORTACION_ADICIONAL.
                If ucTRABAJADOR.SueldoIntegrado >= SM25_Calc Then
                    dPROV_IV = SM_Calc * PORC_APORTACION_ADICIONAL * (ucPERIODO.Dias + TD - (dDIAS_FALTAS + dTOTAL_DIAS_TRABAJADOS)) * (PORC_RETIRO / 100)
                Else
                    dPROV_IV = (ucTRABAJADOR.SueldoIntegrado) * (ucPERIODO.Dias + TD + dTOTAL_DIAS_BIMESTRE - (dDIAS_FALTAS + dTOTAL_DIAS_TRABAJADOS)) * (PORC_RETIRO / 100)
                End If
                dRET = (ucTRABAJADOR.SueldoIntegrado) * (ucPERIODO.Dias + TD + dTOTAL_DIAS_BIMESTRE - (dDIAS_FALTAS + dTOTAL_DIAS_TRABAJADOS)) * (PORC_GUARDERIAS / 100)

                If ucTRABAJADOR.SueldoIntegrado >= SM25_Calc Then
                    dPROV_GS = SM_Calc * PORC_APORTACION_ADICIONAL * (ucPERIODO.Dias + TD + dTOTAL_DIAS_BIMESTRE - (dDIAS_FALTAS + dTOTAL_DIAS_TRABAJADOS)) * (PORC_PRESTACIONES_DINERO / 100)
                    dPROV_CV = SM_Calc * PORC_APORTACION_ADICIONAL * (miCONCEPTOs.Item("DNOM").Total + miCONCEPTOs.Item("SEPD").Total + miCONCEPTOs.Item("DPEND").Total + dTOTAL_DIAS_BIMESTRE) * (PORC_PATRONES_PP / 100)
                Else
                    dPROV_GS = ucTRABAJADOR.SueldoIntegrado * (ucPERIODO.Dias + TD + dTOTAL_DIAS_BIMESTRE - (dDIAS_FALTAS + dTOTAL_DIAS_TRABAJADOS)) * (PORC_PRESTACIONES_DINERO / 100)
                    dPROV_CV = ucTRABAJADOR.SueldoIntegrado * (miCONCEPTOs.Item("DNOM").Total + miCONCEPTOs.Item("SEPD").Total + miCONCEPTOs.Item("DPEND").Total + dTOTAL_DIAS_BIMESTRE) * (PORC_PATRONES_PP / 100)
                End If

                miCONCEPTOs.Item("PROIV").Total = dPROV_IV
                miCONCEPTOs.Item("PROCV").Total = dPROV_GS

                ' PIMSP sums the eight terms. PROIV and PROCV above store two of those same terms
                ' separately.
                miCONCEPTOs.Item("PIMSP").Total = dBSM + dBSM3 + dIVINFO + dINV + dEYMP + dPROV_IV + dRET + dPROV_GS

            Catch ex As Exception
                ' The exception is only displayed, and the PIMSP, PROIV and PROCV totals keep
                ' their earlier values.
                System.Windows.Forms.MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' obtiene la provision de infonavit
        ''' </summary>
        Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Computes the INFONAVIT provision as 5% of the integrated wage times the payable
            ' days, where the payable days are the period days plus any extra days minus DAUS.
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim ucTRABAJADOR As CLS_TRABAJADORc
            Dim ucPERIODO As CLS_PERIODO

            Dim iDIAS_QUINCENA As Integer
            Dim dTOTAL_DIAS_MES As Integer
            Dim dTOTAL_DIAS_BIMESTRE As Integer
            Dim dTOTAL_DIAS_TRABAJADOS As Integer

            Try
                ucTRABAJADOR = mTRABAJADOR
                miCONCEPTOs = mCONCEPTOS
                ucPERIODO = mPERIODO

                ' A category starting with "S" adds one day.
                iDIAS_QUINCENA = IIf(Mid(ucPERIODO.Categoria, 1, 1) = "S", 1, 0)
                dTOTAL_DIAS_MES = DateTime.DaysInMonth(Year(ucPERIODO.FechaInicial), Month(ucPERIODO.FechaInicial))
                dTOTAL_DIAS_BIMESTRE = 0

                ' One more day is added for the last "Q" period of a 31-day month, for worker
                ' types starting with "C", when PagoConfianza is set.
                If dTOTAL_DIAS_MES = 31 And Mid(ucPERIODO.Categoria, 1, 1) = "Q" And _
                    ucPERIODO.IsMesFin And _
                    Mid(ucTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                    dTOTAL_DIAS_BIMESTRE = 1
                End If

                ' Example: Dias 15, plus one extra day, minus DAUS 2 gives 14 days. With a wage of
                ' 400 that is 400 × 14 × 0.05 = 280.
                dTOTAL_DIAS_TRABAJADOS = miCONCEPTOs.Item("DAUS").Total

                '       PI =  UMI x D x %PI
                miCONCEPTOs.Item("PINFP").Total = ucTRABAJADOR.SueldoIntegrado * (ucPERIODO.Dias + iDIAS_QUINCENA + dTOTAL_DIAS_BIMESTRE - dTOTAL_DIAS_TRABAJADOS) * (5 / 100)

            Catch ex As Exception
                ' The exception is only displayed, and PINFP keeps its earlier Total.
                System.Windows.Forms.MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' obtiene la provision de aguinaldo
        ''' </summary>
        Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Provisions the year-end bonus (aguinaldo) as the bonus days for the worker's type
            ' and seniority spread over 365, times payable days, times the daily wage.
            Dim miCONCEPTOs As CLS_COLLECTION_CONCEPTOS
            Dim ucTRABAJADOR As CLS_TRABAJADORc
            Dim ucPERIODO As CLS_PERIODO

            Dim iAntiguedad As Integer
            Dim iMesFin As Integer
            Dim iDiasAnuales As Integer
            Dim dProv As Double
            Dim iDiasQ As Integer

            Try
                miCONCEPTOs = mCONCEPTOS
                ucTRABAJADOR = mTRABAJADOR
                ucPERIODO = mPERIODO

                iDiasQ = IIf(Mid(ucPERIODO.Categoria, 1, 1) = "S", 1, 0)
                ' Holds the number of days in the month the period starts in. The same extra-day
                ' rule as the INFONAVIT provision follows.
                iMesFin = DateTime.DaysInMonth(Year(ucPERIODO.FechaInicial), Month(ucPERIODO.FechaInicial))
                Dim dmiDiaFin As Integer = 0
                If iMesFin = 31 And Mid(ucPERIODO.Categoria, 1, 1) = "Q" _
                    And ucPERIODO.IsMesFin And Mid(ucTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                    dmiDiaFin = 1
                End If

                'CALCULO DE AÑOS DE ANTIGUEDAD AL FINAL DE ESTE PERIODO NOMINAL
                iAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Seniority is completed years plus one, so two full years look up row 3. The row
                ' is matched on the trimmed worker type and on antiguedad compared as a string.
                Dim drTIPOSINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim &
                                                  "' AND antiguedad = '" & CStr(iAntiguedad) & "'")
                ' When no row matches, dProv keeps its initial 0 and AGUI becomes 0.
                If drTIPOSINTEGRACION.Length > 0 Then
                    iDiasAnuales = drTIPOSINTEGRACION(0).Item("dias_aguinaldo")
                    ' Example: 15 bonus days, DNOM 12, SEPD 2, DPEND 0, no extra day and a daily
                    ' wage of 300 give 15/365 × 14 × 300 ≈ 172.60.
                    dProv = (iDiasAnuales / 365) * (miCONCEPTOs.Item("DNOM").Total + miCONCEPTOs.Item("SEPD").Total + miCONCEPTOs.Item("DPEND").Total + dmiDiaFin) * mTRABAJADOR.SueldoDiario
                End If
                miCONCEPTOs.Item("AGUI").Total = dProv
            Catch ex As Exception
                ' The exception is only displayed, and AGUI keeps its earlier Total.
                System.Windows.Forms.MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
            End Try
        End Function

    End Class

End Namespace
