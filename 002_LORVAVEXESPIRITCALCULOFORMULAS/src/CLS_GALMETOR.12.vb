Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VISTAS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets DIASX.Total to the number of gdtAUSENTISMOSc rows of type 'X' for this worker inside
    ''' the period window, but only when PagoVigencia is "NO"; under any other setting Total is left
    ''' as it was. A captured DIASX short-circuits to its Cap1.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '04/01/2020 3.1.23.1 
        Try


            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPeriodo As CLS_PERIODO = mPERIODO
            Dim resultado As Integer = 0
            If objCONCEPTOS.ITEM("DIASX").Capturado Then

                objCONCEPTOS.ITEM("DIASX").Total = objCONCEPTOS.ITEM("DIASX").Cap1

                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date, FechaFinal As Date
                ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value uses
                ' the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = objPeriodo.FechaCorteInicial
                    FechaFinal = objPeriodo.FechaCorteFinal
                Else
                    FechaInicial = objPeriodo.FechaInicial
                    FechaFinal = objPeriodo.FechaFinal
                End If
                ' When the worker's last movement falls inside the window, counting starts on that
                ' date instead, so earlier days are not counted. Example: a window from day 1 to
                ' day 15 with the last movement on day 6 counts days 6 to 15; a movement outside
                ' the window leaves the start unchanged.
                If objTRABAJADOR.FechaUltimoMov >= FechaInicial And objTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = objTRABAJADOR.FechaUltimoMov
                ' Dates go into the filter as dd/MM/yyyy text, and the worker key is trimmed
                ' before it is matched against cve146.
                Dim Filtro As String = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                Dim drWrk() As DataRow = gdtAUSENTISMOSc.Select(Filtro)
                ' Each matching row adds one; no matches gives 0, which is still written to Total.
                resultado = drWrk.Length

                objCONCEPTOS.ITEM("DIASX").Total = resultado
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts 'V' rows in gdtVACACIONES for this worker within the vacation window and stores the
    ''' count in DVAC.Total. Unlike c_DIASX_DiasDescansoXVacaciones it runs whatever PagoVigencia
    ''' says, and c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever of the two runs last
    ''' decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '04/01/2020 3.1.23.1 
        Try


            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPeriodo As CLS_PERIODO = mPERIODO
            Dim resultado As Integer = 0
            Dim dateFechaInicial As Date, dateFechaFinal As Date
            If objCONCEPTOS.ITEM("DVAC").Capturado Then

                objCONCEPTOS.ITEM("DVAC").Total = objCONCEPTOS.ITEM("DVAC").Cap1

                Exit Function
            End If
            ' TipoCorteVacaciones, not TipoCorteAusentismo, picks between cut-off dates ("A") and
            ' period dates here.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                dateFechaInicial = objPeriodo.FechaCorteInicial
                dateFechaFinal = objPeriodo.FechaCorteFinal
            Else
                dateFechaInicial = objPeriodo.FechaInicial
                dateFechaFinal = objPeriodo.FechaFinal
            End If
            ' Same start adjustment as in c_DIASX_DiasDescansoXVacaciones: a last movement inside
            ' the window becomes the first counted date.
            If objTRABAJADOR.FechaUltimoMov >= dateFechaInicial And objTRABAJADOR.FechaUltimoMov <= dateFechaFinal Then dateFechaInicial = objTRABAJADOR.FechaUltimoMov
            Dim Filtro As String = "(CLAVE_TRABAJADOR='" & objTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dateFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dateFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            Dim drWrk() As DataRow = gdtVACACIONES.Select(Filtro)
            resultado = drWrk.Length

            objCONCEPTOS.ITEM("DVAC").Total = resultado

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Computes payable days DNOM. A captured DNOM wins and is also copied into DVIG.Total.
    ''' Otherwise a captured DVIG is copied into DNOM by reading DVIG.Total, which needs
    ''' c_DVIG_DiasTrabajados to have run. Otherwise DNOM is built from DiasTrabajados and the
    ''' vacation and absence concepts, and the result is never below 0.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '04/02/2020 3.1.23.1
        Dim dblDVAC As Double = 0, dblDFALTAS As Double = 0, dblDIAS As Double = 0
        Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS, objPERIODO As CLS_PERIODO, objTRABAJADOR As CLS_TRABAJADORc

        Try

            objTRABAJADOR = mTRABAJADOR
            objPERIODO = mPERIODO
            objCONCEPTOS = mCONCEPTOS


            '2020-3-16 aumentar DIASC
            If objCONCEPTOS.ITEM("DNOM").Capturado Then

                objCONCEPTOS.ITEM("DNOM").Total = objCONCEPTOS.ITEM("DNOM").Cap1
                objCONCEPTOS.ITEM("DVIG").Total = objCONCEPTOS.ITEM("DNOM").Cap1

            ElseIf objCONCEPTOS.ITEM("DVIG").Capturado Then

                objCONCEPTOS.ITEM("DNOM").Total = objCONCEPTOS.ITEM("DVIG").Total

            Else
                ' Under "SI" the locals dblDVAC and dblDFALTAS are still 0 here, so DNOM ends as
                ' DiasTrabajados - DVAC + SEPD. Example: 15 worked days, DVAC 3 and SEPD 2.5 give
                ' 14.5.
                If gPARAMS02.PagoVigencia = "SI" Then
                    objCONCEPTOS.ITEM("DNOM").Total = objTRABAJADOR.DiasTrabajados - objCONCEPTOS.ITEM("DVAC").Total
                    dblDIAS = objCONCEPTOS.ITEM("DNOM").Total
                    objCONCEPTOS.ITEM("DNOM").Total = dblDIAS - (dblDVAC + dblDFALTAS) + objCONCEPTOS.ITEM("SEPD").Total
                Else
                    ' SEPD.Total is whatever c_SEPD_SeptimoDia last stored, and that function
                    ' divides DNOM.Total or DVIG.Total by 6, so the result depends on which of the
                    ' two runs first.
                    dblDIAS = objTRABAJADOR.DiasTrabajados + objCONCEPTOS.ITEM("SEPD").Total '4/Mar/206 agrega el Dia de descaso a los dias trabajados 

                    dblDVAC = objCONCEPTOS.ITEM("DVAC").Total + objCONCEPTOS.ITEM("DIASC").Total              'agrego la variable

                    dblDFALTAS = objCONCEPTOS.ITEM("DIASF").Total + objCONCEPTOS.ITEM("DINCAP").Total + objCONCEPTOS.ITEM("DIASM").Total + objCONCEPTOS.ITEM("DIAST").Total + objCONCEPTOS.ITEM("DIASO").Total + objCONCEPTOS.ITEM("DIASP").Total + objCONCEPTOS.ITEM("DIASR").Total + objCONCEPTOS.ITEM("DIASS").Total 'se agrega DIASS 08/Abril/15

                    ' Vacation days (DVAC plus DIASC) come off first, and the value is clamped at
                    ' 0 before absences are taken. Example: 15 worked + 2.5 SEPD - (2 DVAC + 1
                    ' DIASC) = 14.5.
                    objCONCEPTOS.ITEM("DNOM").Total = dblDIAS - dblDVAC
                    If objCONCEPTOS.ITEM("DNOM").Total < 0 Then objCONCEPTOS.ITEM("DNOM").Total = 0
                    ' Each absence Total is copied into its Cap1, so later readers of Cap1 see
                    ' the values used here. c_DAUS_DiasAusentismos and c_DINCAP_DiasIncapacidad
                    ' take Cap1 over the employee's own counts only when the concept is captured.
                    objCONCEPTOS.ITEM("DIASF").Cap1 = objCONCEPTOS.ITEM("DIASF").Total
                    objCONCEPTOS.ITEM("DINCAP").Cap1 = objCONCEPTOS.ITEM("DINCAP").Total
                    objCONCEPTOS.ITEM("DIASM").Cap1 = objCONCEPTOS.ITEM("DIASM").Total
                    objCONCEPTOS.ITEM("DIAST").Cap1 = objCONCEPTOS.ITEM("DIAST").Total
                    objCONCEPTOS.ITEM("DIASO").Cap1 = objCONCEPTOS.ITEM("DIASO").Total
                    objCONCEPTOS.ITEM("DIASP").Cap1 = objCONCEPTOS.ITEM("DIASP").Total
                    objCONCEPTOS.ITEM("DIASR").Cap1 = objCONCEPTOS.ITEM("DIASR").Total
                    objCONCEPTOS.ITEM("DIASS").Cap1 = objCONCEPTOS.ITEM("DIASS").Total

                    ' DAUS.Cap1 becomes the sum of the eight absence Cap1 values just copied, so
                    ' it equals the DAUS.Total sum computed below.
                    objCONCEPTOS.ITEM("DAUS").Cap1 = objCONCEPTOS.ITEM("DINCAP").Cap1 + objCONCEPTOS.ITEM("DIASM").Cap1 + objCONCEPTOS.ITEM("DIAST").Cap1 + objCONCEPTOS.ITEM("DIASF").Cap1 + objCONCEPTOS.ITEM("DIASO").Cap1 + objCONCEPTOS.ITEM("DIASP").Cap1 + objCONCEPTOS.ITEM("DIASR").Cap1 + objCONCEPTOS.ITEM("DIASS").Cap1

                    objCONCEPTOS.ITEM("DAUS").Total = objCONCEPTOS.ITEM("DINCAP").Total + objCONCEPTOS.ITEM("DIASM").Total + objCONCEPTOS.ITEM("DIAST").Total + objCONCEPTOS.ITEM("DIASF").Total + objCONCEPTOS.ITEM("DIASO").Total + objCONCEPTOS.ITEM("DIASP").Total + objCONCEPTOS.ITEM("DIASR").Total + objCONCEPTOS.ITEM("DIASS").Total

                    objCONCEPTOS.ITEM("DAUS").Total = objCONCEPTOS.ITEM("DIASF").Total + objCONCEPTOS.ITEM("DINCAP").Total + objCONCEPTOS.ITEM("DIASM").Total + objCONCEPTOS.ITEM("DIAST").Total + objCONCEPTOS.ITEM("DIASO").Total + objCONCEPTOS.ITEM("DIASP").Total + objCONCEPTOS.ITEM("DIASR").Total + objCONCEPTOS.ITEM("DIASS").Total
                    ' The eight absences DIASF, DINCAP, DIASM, DIAST, DIASO, DIASP, DIASR and
                    ' DIASS come off DNOM through DAUS.Total. Continuing the example, 3 absence
                    ' days turn 14.5 into 11.5. This subtraction can go below zero again, which
                    ' the clamp after the If handles.
                    objCONCEPTOS.ITEM("DNOM").Total = objCONCEPTOS.ITEM("DNOM").Total - objCONCEPTOS.ITEM("DAUS").Total
                End If
            End If

            ' This final clamp covers every branch, including a negative captured Cap1 or a
            ' negative DVIG.Total.
            If objCONCEPTOS.ITEM("DNOM").Total < 0 Then objCONCEPTOS.ITEM("DNOM").Total = 0

        Catch ex As Exception
            ' The message carries the worker key so the failing employee can be found in a batch
            ' run.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & objTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Adds into concept 49 the Totals of every concept of type "P" whose key appears in the
    ''' comma-separated gPARAMS02.ConceptosPrevisionSocial list, then mirrors 49 into EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '04/02/2020 3.1.23.1 
        Try
            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objPERIODO As CLS_PERIODO = mPERIODO
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dias As Integer = objCONCEPTOS.Item("DNOM").Total + objCONCEPTOS.Item("DPEND").Total
            Dim topeIntePeriodo As Double = 0
            Dim TopeIntegradoPeriodo As Double = 0
            Dim conceptoAux As String

            topeIntePeriodo = GetSalarioMinimo_(objTRABAJADOR, objPERIODO)
            TopeIntegradoPeriodo = topeIntePeriodo * dias

            TopeIntegradoPeriodo = Decimal.Truncate(TopeIntegradoPeriodo)

            ' The loop walks mCONCEPTOS, the same collection as objCONCEPTOS, so concept 49 itself
            ' is also tested against the list.
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                conceptoAux = concepto.Clave.Trim + ","
                ' InStr returns the match position, or 0 when there is none. And with the
                ' Boolean (True = -1) keeps that position, so a match on a "P" concept passes.
                ' The list is wrapped in commas with spaces removed and searched for ",key,",
                ' so only a whole key matches.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & conceptoAux) And (concepto.TipoConcepto.Trim = "P") Then
                    ' Accumulates with +=, so 49 starts from whatever Total it already held;
                    ' nothing here resets it. Example: the list "P01, P05" becomes ",P01,P05," and
                    ' concept P05, searched as ",P05,", matches at position 5, while a key "P0"
                    ' looks for ",P0," and finds nothing.
                    objCONCEPTOS.Item("49").Total += concepto.Total

                End If
            Next
            ' EX49 takes the final 49 total, including anything 49 held before this call.
            objCONCEPTOS.Item("EX49").Total = objCONCEPTOS.Item("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    '2018-3-19 CASO 3568 REGLA (2) CASO 5993
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '10/03/2020 3.1.23.4
        Try

            ' Writes DVAC from the captured Cap1 or from the worker's DiasVacaciones; mANUALES,
            ' mSALDOS and mTIEMPoEXTRA are not read.
            Dim Resultado As Integer = 0

            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objPeriodo As CLS_PERIODO = mPERIODO
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If objCONCEPTOS.item("DVAC").Capturado Then
                ' Cap1 <> Nothing compares against the type's default value, so a captured Cap1 of
                ' 0 leaves DVAC.Total unchanged rather than zeroing it.
                If objCONCEPTOS.item("DVAC").Cap1 <> Nothing Then
                    objCONCEPTOS.ITEM("DVAC").Total = objCONCEPTOS.ITEM("DVAC").Cap1
                End If
            Else
                Resultado = objTRABAJADOR.DiasVacaciones

                ' A zero or negative DiasVacaciones leaves DVAC.Total as it was, for example the
                ' count c_DVAC_DiasDeVacaciones may already have stored.
                If Resultado > 0 Then
                    objCONCEPTOS.ITEM("DVAC").Total = Resultado
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG as the worker's DiasTrabajados minus vacation-type days, clamped at 0, with a
    ''' 15-day rule for periods whose category starts with "Q" under PagoVigencia "NO". A captured
    ''' DVIG takes its Cap1.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '08/03/2020 3.1.23.3
        'caso 102  09/Mayo/2016
        Dim Total As Double = 0
        ' This local DAUS is separate from the DAUS concept. It sums only DIASF, DIASO, DIASP,
        ' DIASR and DIASS, leaving out DINCAP, DIASM and DIAST.
        Dim DAUS As Double = 0
        Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS, objPERIODO As CLS_PERIODO, objTRABAJADOR As CLS_TRABAJADORc

        Try
            '3/02/2013 Regla 18
            objTRABAJADOR = mTRABAJADOR
            objPERIODO = mPERIODO
            objCONCEPTOS = mCONCEPTOS


            If objCONCEPTOS.ITEM("DVIG").Capturado Then
                objCONCEPTOS.ITEM("DVIG").Total = objCONCEPTOS.ITEM("DVIG").Cap1
            Else

                Total = objCONCEPTOS.ITEM("DVAC").Total + objCONCEPTOS.ITEM("DIASC").Total + objCONCEPTOS.ITEM("DPXP").Total 'SE AGREGA EL CONCEPTO DPXP 6/Abril/2018 
                DAUS = objCONCEPTOS.ITEM("DIASF").Total + objCONCEPTOS.ITEM("DIASO").Total + objCONCEPTOS.ITEM("DIASP").Total + objCONCEPTOS.ITEM("DIASR").Total + objCONCEPTOS.ITEM("DIASS").Total 'SE AGREGO DIASS 08/Abril/15
                ' Example: 15 days worked, DVAC 2, DIASC 0 and DPXP 1 give DVIG 12.
                objCONCEPTOS.ITEM("DVIG").Total = objTRABAJADOR.DiasTrabajados - Total

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With 15 or more of those absence days in a "Q" period, DVIG is set to
                    ' exactly 15, replacing the subtraction above; the absence sum is not
                    ' subtracted in any branch.
                    If Mid(objPERIODO.Categoria, 1, 1) = "Q" And DAUS >= 15 Then objCONCEPTOS.ITEM("DVIG").Total = 15
                End If

                If objCONCEPTOS.ITEM("DVIG").Total < 0 Then objCONCEPTOS.ITEM("DVIG").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & objTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    '2019-5-24 Caso 140 Septimo Dia 
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '08/03/2020 3.1.23.1
        '23/02/2017 caso 279
        Dim dblSEPD_NOM As Object
        Dim x, y As Integer
        Dim objTRABAJADOR As CLS_TRABAJADORc, objCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim objPERIODO As CLS_PERIODO

        Try

            objTRABAJADOR = mTRABAJADOR
            objPERIODO = mPERIODO
            objCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                dblSEPD_NOM = objCONCEPTOS.ITEM("DNOM").Total / 6
            Else
                dblSEPD_NOM = objCONCEPTOS.ITEM("DVIG").Total / 6
            End If

            ' SEPD.Cap1 is always DNOM/6 and SEPD.Total always DVIG/6, whatever PagoVigencia says.
            ' Example: DNOM 12 and DVIG 15 give Cap1 2 and Total 2.5.
            objCONCEPTOS.ITEM("SEPD").Cap1 = objCONCEPTOS.ITEM("DNOM").Total / 6
            objCONCEPTOS.ITEM("SEPD").Total = objCONCEPTOS.ITEM("DVIG").Total / 6
            ' A seven-day period gets no seventh-day value, and both SEPD fields are zeroed.
            If objPERIODO.Dias = 7 Then
                objCONCEPTOS.ITEM("SEPD").Cap1 = 0
                objCONCEPTOS.ITEM("SEPD").Total = 0
            End If
            ' DAUS.Total is overwritten here too: under "NO" with the sum of the eight absence
            ' Totals, otherwise with the constant 7. This replaces the value from an earlier
            ' c_DAUS_DiasAusentismos call, and a later call replaces this one, which decides what
            ' PIMSP and PINFP see.
            If gPARAMS02.PagoVigencia = "NO" Then

                objCONCEPTOS.ITEM("DAUS").Total = objCONCEPTOS.ITEM("DIASF").Total + objCONCEPTOS.ITEM("DINCAP").Total + objCONCEPTOS.ITEM("DIASM").Total + objCONCEPTOS.ITEM("DIAST").Total + objCONCEPTOS.ITEM("DIASO").Total + objCONCEPTOS.ITEM("DIASP").Total + objCONCEPTOS.ITEM("DIASR").Total + objCONCEPTOS.ITEM("DIASS").Total
            Else
                objCONCEPTOS.ITEM("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & objTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Sets DAUS.Total from the captured Cap1 or else from the worker's DiasAusentismo, replacing
    ''' any DAUS.Total written earlier by c_DNOM_DiasDeNomina or c_SEPD_SeptimoDia.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '08/03/2020 3.1.23.1
        Try

            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Cap1 is used only when the concept is marked captured. c_DNOM_DiasDeNomina writes
            ' DAUS.Cap1 in its "NO" branch, but that copy does not replace DiasAusentismo.
            If objCONCEPTOS.ITEM("DAUS").Capturado Then

                objCONCEPTOS.ITEM("DAUS").Total = objCONCEPTOS.ITEM("DAUS").Cap1

            Else
                objCONCEPTOS.ITEM("DAUS").Total = objTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    'Caso 3036
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '08/03/2020 3.1.23.1
        Try

            ' Resultado starts at 0, so DPE.Total is 0 when the worker has no absence table or no
            ' matching rows.
            Dim Resultado As Integer
            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPeriodo As CLS_PERIODO = mPERIODO
            Dim ausentismos As DataTable = objTRABAJADOR.GetAusentismos

            If Not ausentismos Is Nothing Then
                ' Unlike the other counts, this uses the period's own dates with no cut-off choice
                ' and no last-movement adjustment. It wraps them as #MM/dd/yyyy# date literals for
                ' DataTable.Select, and each 'PE' row counts once.
                Dim Filtro As String = "(fecha_ausentismo>=#" & Format(objPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND " &
                    "(fecha_ausentismo<=#" & Format(objPeriodo.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                    "(tipo_ausentismo IN ('PE'))"
                Dim drWrk() As DataRow = ausentismos.Select(Filtro)
                Resultado = drWrk.Length

            End If

            ' There is no captured-value check, so a Cap1 on DPE is never used here.
            objCONCEPTOS.ITEM("DPE").Total = Resultado

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '08/03/2020 3.1.23.1
        Try

            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Copies the worker's DiasDescanso straight into DDESC.Total, with no captured-value
            ' check.
            objCONCEPTOS.ITEM("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '08/03/2020 3.1.23.1
        Try

            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The captured Cap1 wins; otherwise the worker's DiasIncapacidad is used, and PIMSP
            ' later reads this value to separate incapacity days from the other absences.
            If objCONCEPTOS.ITEM("DINCAP").Capturado Then

                objCONCEPTOS.ITEM("DINCAP").Total = objCONCEPTOS.ITEM("DINCAP").Cap1
            Else
                objCONCEPTOS.ITEM("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    'INI caso 102  09/MAYO/2016
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        '08/03/2020 3.1.23.1
        Dim objPeriodo As CLS_PERIODO
        Dim objTRABAJADOR As CLS_TRABAJADORc

        Dim a_FijaPatron As Double, a_FijaTrabajador As Double, c_FijaTrabajador As Double
        Dim DiasMes As Integer, Prima As Integer, DiasAusentismo As Integer, lDiasIncapacidad As Integer
        Dim a_ExcedentePatron As Double, a_ExcedenteTrabajador As Double, c_ExcedenteTrabajador As Double
        Dim a_PrestacionesPatron As Double, a_PrestacionesTrabajador As Double, g_PrestacionesPatron As Double, a_GastosMedicos As Double
        Dim i_PrestacionesPatron As Double, r_PrestacionesPatron As Double, retiro As Double, cv_PrestacionesPatron As Double, guarderias As Double, ivi_Patron As Double
        Dim salario_minimo_dof As Double
        Dim ruTipoTrabajador_uma As Double, UMAxAnual As Double
        Dim RiesgoTrabajador As Double
        Dim drWrk() As DataRow, drAux As DataRow
        Try

            objPeriodo = mPERIODO
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            objTRABAJADOR = mTRABAJADOR


            ' Every amount below that is not based on SueldoIntegrado uses this salary parameter.
            ' The two thresholds after it are 25 times it, for the branches on
            ' ruTipoTrabajador_uma, and 3 times it, for the excess amount. Example: a parameter of
            ' 100 gives 2500 and 300.
            salario_minimo_dof = gPARAMS02.SalarioMinimoDf

            'Se agrego estas 2 variables para calcular el  debe y el haber de estos conceptos PROIV, PROCV 11/Oct./2019
            ruTipoTrabajador_uma = salario_minimo_dof * 25
            UMAxAnual = salario_minimo_dof * 3



            DiasMes = DateTime.DaysInMonth(Year(objPeriodo.FechaInicial), Month(objPeriodo.FechaInicial))
            Prima = 0

            ' Takes the row with the latest FECHA not after the current time. If no row exists,
            ' every rate stays 0 and so does every component of PIMSP. retiro, cvp and APINF may
            ' be null and then count as 0, while the other columns are read as they are.
            drWrk = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If drWrk.Length > 0 Then
                drAux = drWrk(0)
                a_FijaPatron = drAux("cfp")
                a_ExcedentePatron = drAux("cpp")
                g_PrestacionesPatron = drAux("pdp")
                a_PrestacionesPatron = drAux("crpp")
                cv_PrestacionesPatron = drAux("ivp")
                guarderias = drAux("guard")
                ivi_Patron = drAux("ivst")
                retiro = IIf(Not IsDBNull(drAux("retiro")), drAux("retiro"), 0)
                i_PrestacionesPatron = IIf(Not IsDBNull(drAux("cvp")), drAux("cvp"), 0)
                a_GastosMedicos = IIf(Not IsDBNull(drAux("APINF")), drAux("APINF"), 0)
            End If

            ' DAUS minus DINCAP leaves the non-incapacity absences, so lDiasIncapacidad +
            ' DiasAusentismo equals DAUS.Total. Example: DAUS 5 and DINCAP 2 give 3 here, and 5
            ' days are deducted wherever both are subtracted.
            DiasAusentismo = objCONCEPTOS.ITEM("DAUS").Total - objCONCEPTOS.ITEM("DINCAP").Total

            lDiasIncapacidad = objCONCEPTOS.ITEM("DINCAP").Total

            ' The worker's risk percentage comes from the first matching row of gdtREgPATRONALES;
            ' with no row it is 0, and so is r_PrestacionesPatron.
            drWrk = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If drWrk.Length > 0 Then
                drAux = drWrk(0)

                RiesgoTrabajador = drAux("RIESGO_TRABAJO")
            Else
                RiesgoTrabajador = 0
            End If


            ' Prima is fixed at 0 in this function. The first four amounts deduct only incapacity
            ' days. Example: parameter 100, a 15-day period, 2 incapacity days and a rate of 20
            ' give 100 * 13 * 0.2 = 260.
            a_FijaTrabajador = salario_minimo_dof * (objPeriodo.Dias + Prima - lDiasIncapacidad) * (a_FijaPatron / 100)

            ' Only the part of SueldoIntegrado above three times the parameter is charged, and at
            ' or below it the amount is 0. Example: 500 against a threshold of 300 charges 200 per
            ' day.
            If mTRABAJADOR.SueldoIntegrado > UMAxAnual Then
                a_ExcedenteTrabajador = (mTRABAJADOR.SueldoIntegrado - UMAxAnual) * (objPeriodo.Dias + Prima - lDiasIncapacidad) * (a_ExcedentePatron / 100)
            Else
                a_ExcedenteTrabajador = 0
            End If
            a_PrestacionesTrabajador = mTRABAJADOR.SueldoIntegrado * (objPeriodo.Dias + Prima - lDiasIncapacidad) * (g_PrestacionesPatron / 100)
            ' a_PrestacionesPatron held the crpp rate until this line and now holds the amount.
            ' g_PrestacionesPatron likewise holds the pdp rate until it is reused below for the
            ' guarderias amount.
            a_PrestacionesPatron = mTRABAJADOR.SueldoIntegrado * (objPeriodo.Dias + Prima - lDiasIncapacidad) * (a_PrestacionesPatron / 100)

            ' From here on, the day counts deduct both incapacity and the other absences, that is
            ' the whole DAUS.Total.
            r_PrestacionesPatron = mTRABAJADOR.SueldoIntegrado * (objPeriodo.Dias + Prima - (lDiasIncapacidad + DiasAusentismo)) * (RiesgoTrabajador / 100)

            ' At or above 25 times the parameter, the base becomes the parameter times the ivst
            ' rate instead of SueldoIntegrado.
            If mTRABAJADOR.SueldoIntegrado >= ruTipoTrabajador_uma Then
                c_FijaTrabajador = salario_minimo_dof * ivi_Patron * (objPeriodo.Dias - (lDiasIncapacidad + DiasAusentismo)) * (cv_PrestacionesPatron / 100)

            Else
                c_FijaTrabajador = mTRABAJADOR.SueldoIntegrado * (objPeriodo.Dias + Prima - (lDiasIncapacidad + DiasAusentismo)) * (cv_PrestacionesPatron / 100)
            End If
            g_PrestacionesPatron = mTRABAJADOR.SueldoIntegrado * (objPeriodo.Dias + Prima - (lDiasIncapacidad + DiasAusentismo)) * (guarderias / 100)

            If mTRABAJADOR.SueldoIntegrado >= ruTipoTrabajador_uma Then

                c_ExcedenteTrabajador = salario_minimo_dof * ivi_Patron * (objPeriodo.Dias + Prima - (lDiasIncapacidad + DiasAusentismo)) * (i_PrestacionesPatron / 100)
                ' Medical expenses use DNOM plus DPEND days rather than the period's days.
                a_GastosMedicos = salario_minimo_dof * ivi_Patron * (objCONCEPTOS.ITEM("DNOM").Total + objCONCEPTOS.ITEM("DPEND").Total + Prima) * (a_GastosMedicos / 100)

            Else
                c_ExcedenteTrabajador = mTRABAJADOR.SueldoIntegrado * (objPeriodo.Dias + Prima - (lDiasIncapacidad + DiasAusentismo)) * (i_PrestacionesPatron / 100)
                a_GastosMedicos = mTRABAJADOR.SueldoIntegrado * (objCONCEPTOS.ITEM("DNOM").Total + objCONCEPTOS.ITEM("DPEND").Total + Prima) * (a_GastosMedicos / 100)
            End If

            'asigna valores a conceptos de haber
            objCONCEPTOS.ITEM("PROIV").Total = c_FijaTrabajador
            objCONCEPTOS.ITEM("PROCV").Total = c_ExcedenteTrabajador

            ' PIMSP is the sum of eight amounts; PROIV and PROCV above carry two of them
            ' separately as well.
            objCONCEPTOS.ITEM("PIMSP").Total = a_FijaTrabajador +
                a_ExcedenteTrabajador +
                a_PrestacionesTrabajador +
                a_PrestacionesPatron +
                r_PrestacionesPatron +
                c_FijaTrabajador +
                g_PrestacionesPatron +
                c_ExcedenteTrabajador

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try

    End Function
    'FIN caso 102  09/MAYO/2016

    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        '08/03/2020 3.1.23.1
        Try

            ' Computes PINFP as 5% of SueldoIntegrado times the period days plus an optional extra
            ' day, less DAUS.Total; DiasMes only feeds the test for the extra day.
            Dim DiasFalta As Integer, DiasMes As Integer, Prima As Integer

            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPeriodo As CLS_PERIODO = mPERIODO


            DiasMes = DateTime.DaysInMonth(Year(objPeriodo.FechaInicial), Month(objPeriodo.FechaInicial))
            Prima = 0
            'PRIMA DOMINICAL PARA CONFIANZA AGOSTO/2010
            If DiasMes = 31 And Mid(objPeriodo.Categoria, 1, 1) = "Q" And objPeriodo.IsMesFin And Mid(objTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                Prima = 1
            End If

            ' Example: SueldoIntegrado 400, a 16-day period, Prima 1 and DAUS 2 give 400 * 15 *
            ' 0.05 = 300.
            DiasFalta = objCONCEPTOS.ITEM("DAUS").Total

            'INI 2010.06.29 SE SUGIERE SUMAR SALARIO BASE MAS PRIMA DOMINICAL PARA INFONAVIT
            objCONCEPTOS.ITEM("PINFP").Total = objTRABAJADOR.SueldoIntegrado * (objPeriodo.Dias + Prima - DiasFalta) * 0.05
            'FIN 2010.06.29 SE SUGIERE SUMAR SALARIO BASE MAS PRIMA DOMINICAL PARA INFONAVIT

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '08/03/2020 3.1.23.1
        Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim salario_minimo As Double
        Dim drWrk() As DataRow

        Try

            objCONCEPTOS = mCONCEPTOS

            ' Completed years counted by anniversaries, plus one. Hired December 2019 with a
            ' period ending January 2020 gives 0 + 1 = 1.
            Dim intANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            ' Looks up the worker type and seniority in dbTIPOSINTEGRACION, with the seniority
            ' written into the filter as a quoted value.
            Dim query As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & intANTIGUEDAD & "'"
            drWrk = dbTIPOSINTEGRACION.Select(query)

            ' With no matching row, salario_minimo stays 0, so PROAG.Total is set to 0.
            If drWrk.Length > 0 Then
                Dim diasAguinaldo As Integer = drWrk(0)("dias_aguinaldo")

                ' Example: 15 aguinaldo days, DNOM 15, DPEND 0 and SueldoDiario 365 give 15/365 *
                ' 15 * 365 = 225. The / operator gives a fractional result here, not integer
                ' division.
                salario_minimo = (diasAguinaldo / 365) * (objCONCEPTOS.ITEM("DNOM").Total + objCONCEPTOS.ITEM("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            objCONCEPTOS.ITEM("PROAG").Total = salario_minimo


        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)

        End Try
    End Function

End Class
