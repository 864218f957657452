' Computes the day counts and provisions of one worker's payroll period, storing each result in an
' entry of the shared concept collection, found by key. The methods pass data to each other only
' through those entries, so each result depends on which totals were filled before it runs. For
' example, c_DNOM reads the SEPD total, c_SEPD reads DNOM and DVIG, and the IMSS, INFONAVIT and
' bonus provisions read DNOM, DPEND, DAUS and DINCAP. Several methods use a hand-entered value
' (Cap1) instead of computing one when the concept's Capturado flag is set. Global parameters in
' gPARAMS02 choose between branches. Any exception is caught and shown in a message box, and
' totals assigned before the failure are kept.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets DVAC either to its entered value or to the number of vacation rows ('V') in the global
    ''' vacations table for this worker inside a date window. Example: a window of 01/03 to 15/03
    ''' and a last movement on 05/03 narrows the window to 05/03 to 15/03. Three matching rows in
    ''' that window give DVAC = 3.
    ''' </summary>
    Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DVAC_DiasDeVacaciones
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iDiasTotales As Integer = 0
                        ' An entered value takes priority, and the vacations table is not read at
                        ' all.
                        If mCONCEPTOS("DVAC").Capturado Then
                            mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                        Else
                            Dim strx As String
                            Dim mDiasTotales() As DataRow
                            Dim dtTemp As DateTime
                            Dim dtTemp2 As DateTime
                            ' "A" measures the window between the period's cut-off dates. Any
                            ' other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                dtTemp = mPERIODO.FechaCorteInicial
                                dtTemp2 = mPERIODO.FechaCorteFinal
                            Else
                                dtTemp = mPERIODO.FechaInicial
                                dtTemp2 = mPERIODO.FechaFinal
                            End If

                            ' Both ends are inclusive, so a movement dated exactly on either edge
                            ' still moves the start of the window to that date. The end of the
                            ' window never changes.
                            If DateTime.Compare(mTRABAJADOR.FechaUltimoMov, dtTemp) >= 0 And DateTime.Compare(mTRABAJADOR.FechaUltimoMov, dtTemp2) <= 0 Then
                                dtTemp = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The filter quotes the trimmed worker key and writes both dates as
                            ' day/month/year text inside quotes, not as # date literals.
                            strx = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dtTemp, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtTemp2, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            mDiasTotales = MOD_TABLAS.gdtVACACIONES.Select(strx)

                            ' The result counts rows, not distinct dates, so two rows for the same
                            ' day count as two days.
                            iDiasTotales = mDiasTotales.Length
                            mCONCEPTOS("DVAC").Total = iDiasTotales

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' On failure, DVAC keeps whatever total it had before the call.
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DNOM, the payable days. The order of precedence is: an entered DNOM (which is also
    ''' copied to DVIG), then an entered DVIG, then a computed value. The computed value is chosen
    ''' by PagoVigencia. The result is never below 0.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DNOM_DiasDeNomina
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim DiasTotales As Double = 0
                        Dim DiasVac As Double = 0
                        Dim DiasAus As Double = 0
                        If mCONCEPTOS("DNOM").Capturado Then
                            mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Cap1
                            mCONCEPTOS("DVIG").Total = mCONCEPTOS("DNOM").Cap1
                        Else
                            ' Copies the DVIG total, so DVIG must already hold its entered value
                            ' before this runs.
                            If mCONCEPTOS("DVIG").Capturado Then
                                mCONCEPTOS("DNOM").Total = mCONCEPTOS("DVIG").Total
                            Else
                                ' With PagoVigencia "SI", no absence concepts are subtracted. Only
                                ' vacations come off the days worked, and the seventh-day total is
                                ' added back.
                                If gPARAMS02.PagoVigencia = "SI" Then

                                    mCONCEPTOS("DNOM").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS("DVAC").Total
                                    DiasTotales = mCONCEPTOS("DNOM").Total
                                    ' DiasVac and DiasAus are still 0 in this branch, so the
                                    ' expression equals DiasTrabajados - DVAC + SEPD. Example: 15
                                    ' - 2 + 2.5 = 15.5.
                                    mCONCEPTOS("DNOM").Total = DiasTotales - (DiasVac + DiasAus) + mCONCEPTOS("SEPD").Total

                                Else
                                    ' SEPD.Total is whatever c_SEPD_SeptimoDia last left there, or
                                    ' its initial value if that method has not run yet.
                                    DiasTotales = mTRABAJADOR.DiasTrabajados + mCONCEPTOS("SEPD").Total
                                    DiasVac = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total
                                    DiasAus = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + _
                                              mCONCEPTOS("DIAST").Total + mCONCEPTOS("DIASO").Total + _
                                              mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + _
                                              mCONCEPTOS("DIASS").Total

                                    mCONCEPTOS("DNOM").Total = DiasTotales - DiasVac
                                    ' Floors at 0 before the absences are subtracted. The check at
                                    ' the end of the method floors again after they are.
                                    If mCONCEPTOS("DNOM").Total < 0 Then
                                        mCONCEPTOS("DNOM").Total = 0
                                    End If

                                    ' Makes each absence's Cap1 equal its total.
                                    ' c_DINCAP_DiasIncapacidad and c_DAUS_DiasAusentismos keep a
                                    ' non-zero Cap1, so a later call to them keeps these values
                                    ' instead of rereading the worker's fields.
                                    mCONCEPTOS("DIASF").Cap1 = mCONCEPTOS("DIASF").Total
                                    mCONCEPTOS("DINCAP").Cap1 = mCONCEPTOS("DINCAP").Total
                                    mCONCEPTOS("DIASM").Cap1 = mCONCEPTOS("DIASM").Total
                                    mCONCEPTOS("DIAST").Cap1 = mCONCEPTOS("DIAST").Total
                                    mCONCEPTOS("DIASO").Cap1 = mCONCEPTOS("DIASO").Total
                                    mCONCEPTOS("DIASP").Cap1 = mCONCEPTOS("DIASP").Total
                                    mCONCEPTOS("DIASR").Cap1 = mCONCEPTOS("DIASR").Total
                                    mCONCEPTOS("DIASS").Cap1 = mCONCEPTOS("DIASS").Total

                                    ' DAUS gets the sum of the eight absence concepts in both Cap1
                                    ' and Total. Because Cap1 is then non-zero whenever any
                                    ' absence exists, c_DAUS_DiasAusentismos will keep this sum.
                                    mCONCEPTOS("DAUS").Cap1 = mCONCEPTOS("DINCAP").Cap1 + _
                                                              mCONCEPTOS("DIASM").Cap1 + _
                                                              mCONCEPTOS("DIAST").Cap1 + _
                                                              mCONCEPTOS("DIASF").Cap1 + _
                                                              mCONCEPTOS("DIASO").Cap1 + _
                                                              mCONCEPTOS("DIASP").Cap1 + _
                                                              mCONCEPTOS("DIASR").Cap1 + _
                                                              mCONCEPTOS("DIASS").Cap1

                                    mCONCEPTOS("DAUS").Total = mCONCEPTOS("DINCAP").Total + _
                                                               mCONCEPTOS("DIASM").Total + _
                                                               mCONCEPTOS("DIAST").Total + _
                                                               mCONCEPTOS("DIASF").Total + _
                                                               mCONCEPTOS("DIASO").Total + _
                                                               mCONCEPTOS("DIASP").Total + _
                                                               mCONCEPTOS("DIASR").Total + _
                                                               mCONCEPTOS("DIASS").Total

                                    mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total + _
                                                               mCONCEPTOS("DINCAP").Total + _
                                                               mCONCEPTOS("DIASM").Total + _
                                                               mCONCEPTOS("DIAST").Total + _
                                                               mCONCEPTOS("DIASO").Total + _
                                                               mCONCEPTOS("DIASP").Total + _
                                                               mCONCEPTOS("DIASR").Total + _
                                                               mCONCEPTOS("DIASS").Total

                                    ' Example: 15 days worked, SEPD 0, DVAC 2 and DIASC 1 give 12.
                                    ' With DIASF 1 and DINCAP 2, DAUS is 3, so DNOM ends at 9.
                                    mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Total - mCONCEPTOS("DAUS").Total

                                End If
                            End If

                            ' Applies to both computed branches. An entered DNOM or DVIG is left
                            ' as entered, even if it is negative.
                            If mCONCEPTOS("DNOM").Total < 0 Then
                                mCONCEPTOS("DNOM").Total = 0
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the totals of social-welfare concepts into concept 49 and mirrors the result into EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_49_PREVISION_SOCIAL_
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dblSueldoMinimo As Double
                        Dim dblMontoTexcento As Double
                        Dim iDias As Integer
                        Dim strCvePrevision As String
                        ' DNOM plus DPEND is stored in an Integer, so a fractional day count is
                        ' rounded to a whole number.
                        iDias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total

                        ' AplicaUma "SI" on concept 49 selects the daily UMA. Any other value
                        ' selects the minimum wage from gPARAMS02.
                        dblSueldoMinimo = IIf(mCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        dblMontoTexcento = dblSueldoMinimo * iDias
                        dblMontoTexcento = Math.Truncate(CDec(dblMontoTexcento))
                        ' Every concept in the collection is checked, including 49 itself.
                        For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                            strCvePrevision = mCONCEPTO.Clave.Trim & ","
                            ' InStr gives the 1-based position or 0. And-ing it with True (-1)
                            ' keeps a non-zero position, so the test passes only when the key
                            ' is found and the type is "P". The key is searched between commas,
                            ' so "1" is not found in "11,"; every key in the list must end with
                            ' a comma, the last one included.
                            If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & strCvePrevision) And (mCONCEPTO.TipoConcepto.Trim = "P") Then
                                ' The sum is added onto the total 49 already holds, not assigned
                                ' to it.
                                mCONCEPTOS("49").Total += mCONCEPTO.Total
                            End If
                        Next
                        ' EX49 always ends equal to 49 when the loop completes.
                        mCONCEPTOS("EX49").Total = mCONCEPTOS("49").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC from a non-zero entered value, or from the worker's own DiasVacaciones when that
    ''' is positive. An entered 0, or a worker value of 0 or less, leaves DVAC's existing total
    ''' untouched.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.c_DIAS_DiasVacaciones

        Try
            Dim iDias As Integer = 0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If mCONCEPTOS("DVAC").Capturado Then
                            If mCONCEPTOS("DVAC").Cap1 <> 0 Then
                                mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                            End If
                        Else
                            iDias = mTRABAJADOR.DiasVacaciones
                            If iDias > 0 Then
                                mCONCEPTOS("DVAC").Total = iDias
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
    ''' Sets DVIG, the days in force. It is an entered value, or days worked minus paid leave (DVAC
    ''' + DIASC + DPXP), floored at 0. Example: 15 worked minus 3 vacation days gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DVIG_DiasTrabajados
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim iDiasPagados As Double = 0
                        Dim iDiasNoPagados As Double = 0
                        If mCONCEPTOS("DVIG").Capturado Then
                            mCONCEPTOS("DVIG").Total = mCONCEPTOS("DVIG").Cap1
                        Else
                            iDiasPagados = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPXP").Total
                            ' Counts only DIASF, DIASO, DIASP, DIASR and DIASS. DINCAP, DIASM and
                            ' DIAST are not part of this sum.
                            iDiasNoPagados = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASO").Total + _
                                             mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + _
                                             mCONCEPTOS("DIASS").Total
                            mCONCEPTOS("DVIG").Total = mTRABAJADOR.DiasTrabajados - iDiasPagados

                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' With PagoVigencia "NO", in a period whose category starts with
                                ' "Q", unpaid absences above the days worked reset DVIG to the
                                ' full days worked. Example: 16 unpaid against 15 worked gives
                                ' DVIG = 15.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And iDiasNoPagados > mTRABAJADOR.DiasTrabajados Then
                                    mCONCEPTOS("DVIG").Total = mTRABAJADOR.DiasTrabajados
                                End If
                            End If

                            If mCONCEPTOS("DVIG").Total < 0 Then
                                mCONCEPTOS("DVIG").Total = 0
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the seventh-day share as one sixth of the day counts: Cap1 from DNOM and Total from
    ''' DVIG. It then sets DAUS depending on PagoVigencia. Example: DNOM 9 and DVIG 12 give Cap1 1.5
    ''' and Total 2.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_SEPD_SeptimoDia
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dblSepD As Object
                        Dim j As Integer = 0
                        Dim dblIncapacidad As Integer
                        Dim intDiasSuspencionRelaciones As Integer

                        If gPARAMS02.PagoVigencia = "NO" Then
                            dblSepD = mCONCEPTOS("DNOM").Total / 6
                        Else
                            dblSepD = mCONCEPTOS("DVIG").Total / 6
                        End If

                        ' c_DNOM_DiasDeNomina adds SEPD.Total and this line reads DNOM.Total, so
                        ' each method sees whatever the other produced in its most recent run.
                        mCONCEPTOS("SEPD").Cap1 = mCONCEPTOS("DNOM").Total / 6
                        mCONCEPTOS("SEPD").Total = mCONCEPTOS("DVIG").Total / 6

                        ' Periods of exactly seven days carry no separate seventh-day share, so
                        ' both values are zeroed.
                        If mPERIODO.Dias = 7 Then
                            mCONCEPTOS("SEPD").Cap1 = 0
                            mCONCEPTOS("SEPD").Total = 0
                        End If

                        ' With PagoVigencia "NO", DAUS becomes the same eight-term absence sum
                        ' that c_DNOM_DiasDeNomina builds. Otherwise it is set to a fixed 7.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total + _
                                                       mCONCEPTOS("DINCAP").Total + _
                                                       mCONCEPTOS("DIASM").Total + _
                                                       mCONCEPTOS("DIAST").Total + _
                                                       mCONCEPTOS("DIASO").Total + _
                                                       mCONCEPTOS("DIASP").Total + _
                                                       mCONCEPTOS("DIASR").Total + _
                                                       mCONCEPTOS("DIASS").Total
                        Else
                            mCONCEPTOS("DAUS").Total = 7
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps DAUS's Cap1 when it is non-zero or entered. Otherwise DAUS takes the worker's
    ''' DiasAusentismo, overwriting any sum left by c_DNOM_DiasDeNomina or c_SEPD_SeptimoDia.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.c_DAUS_DiasAusentismos
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (mCONCEPTOS("DAUS").Cap1 <> 0) Or (mCONCEPTOS("DAUS").Capturado) Then
                        mCONCEPTOS("DAUS").Total = mCONCEPTOS("DAUS").Cap1
                    Else
                        mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated inside the period and stores the count
    ''' in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.c_DPE_DiasPermisoEspecial
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dtTemp As System.Data.DataTable = mTRABAJADOR.GetAusentismos
                        Dim drTemp() As DataRow
                        Dim strx As String
                        Dim iDiasKardex As Integer

                        ' When the worker has no absence table, the count stays 0, so DPE is set
                        ' to 0 rather than left unchanged.
                        If (Not (dtTemp Is Nothing)) Then
                            ' The dates go into # literals written month/day/year, the form
                            ' DataTable filter expressions read for dates. Both bounds are
                            ' inclusive.
                            strx = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                                    Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                            drTemp = dtTemp.Select(strx)
                            iDiasKardex = drTemp.Length
                        End If
                        mCONCEPTOS("DPE").Total = iDiasKardex
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days straight into DDESC, with no entered-value check.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.c_DDESC_DiasDescanso
        Try
            With mCONCEPTOS
                mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same precedence as c_DAUS_DiasAusentismos: a non-zero or entered Cap1 wins, otherwise the
    ''' worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.c_DINCAP_DiasIncapacidad
        Try
            With mCONCEPTOS
                If (mCONCEPTOS("DINCAP").Cap1 <> 0) Or (mCONCEPTOS("DINCAP").Capturado) Then
                    mCONCEPTOS("DINCAP").Total = mCONCEPTOS("DINCAP").Cap1
                Else
                    mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Estimates the employer's IMSS contributions for the period. Each branch multiplies a daily
    ''' wage by a day count and a percentage rate. The total goes to PIMSP, and the disability and
    ''' old-age parts are also stored separately in PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PIMSP_PROVISION_IMSS_
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        Dim dblSMGD As Double
                        Dim dblTopeCotizar As Double
                        Dim dblTopeCotizar2 As Double
                        Dim cfp As Double
                        Dim cpp As Double
                        Dim pdp As Double
                        Dim crpp As Double
                        Dim crt As Double
                        Dim ivp As Double
                        Dim guard As Double
                        Dim ivst As Double
                        Dim rt As Double
                        Dim cvp As Double
                        Dim apinf As Double
                        Dim iDiasMes As Integer
                        Dim dblProvisionRT As Double
                        Dim dblProvisionCV As Double
                        Dim dblProvisionAPINF As Double
                        Dim sdItem() As DataRow
                        Dim drPorcs As DataRow

                        ' The same base chosen by AplicaUma serves two caps: 3 times the base
                        ' marks the excess part of one contribution, and 25 times the base is the
                        ' contribution ceiling.
                        dblSMGD = IIf(mCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        dblTopeCotizar = dblSMGD * 25
                        dblTopeCotizar2 = dblSMGD * 3
                        iDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim iDiasExtra As Integer = 0

                        ' This takes the most recent rate row dated on or before the period's
                        ' start date. With no row, every rate stays 0 and all IMSS provisions
                        ' come out 0.
                        sdItem = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                        ' retiro, cvp and APINF may be null and then count as 0. A null in any
                        ' other rate column throws, and the exception handler catches it before
                        ' PIMSP is written.
                        If sdItem.Length > 0 Then
                            drPorcs = sdItem(0)
                            cfp = drPorcs.Item("cfp")
                            cpp = drPorcs.Item("cpp")
                            pdp = drPorcs.Item("pdp")
                            crpp = drPorcs.Item("crpp")
                            ivp = drPorcs.Item("ivp")
                            guard = drPorcs.Item("guard")
                            ivst = drPorcs.Item("ivst")
                            crt = IIf(Not IsDBNull(drPorcs.Item("retiro")), drPorcs.Item("retiro"), 0)
                            cvp = IIf(Not IsDBNull(drPorcs.Item("cvp")), drPorcs.Item("cvp"), 0)
                            apinf = IIf(Not IsDBNull(drPorcs.Item("APINF")), drPorcs.Item("APINF"), 0)
                        End If

                        ' DAUS - DINCAP, rounded into an Integer. When DAUS is the eight-term sum,
                        ' which includes DINCAP, this leaves the non-incapacity absence days.
                        ' Example: DAUS 3 and DINCAP 2 give 1.
                        Dim iDiasAbono As Integer = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DINCAP").Total
                        Dim iDiasIncapacidad As Integer = mCONCEPTOS("DINCAP").Total


                        ' Reads the work-risk rate from the worker's first employer-registry row.
                        ' With no row, that part of the provision is 0.
                        sdItem = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                        If sdItem.Length > 0 Then
                            drPorcs = sdItem(0)
                            rt = drPorcs.Item("RIESGO_TRABAJO")
                        Else
                            rt = 0
                        End If

                        ' Four branches (this one and the three below) subtract only incapacity
                        ' days. Example: base 100, 15 period days and 2 incapacity days give 100 ×
                        ' 13 × cfp / 100.
                        Dim dblCFP As Double = (dblSMGD * (mPERIODO.Dias + iDiasExtra - iDiasIncapacidad)) * (cfp / 100)
                        Dim dblCPP As Double
                        ' Only the part of the integrated wage above 3 times the base is charged.
                        ' Example: wage 500 and base 100 give (500 - 300) × 13 days × cpp / 100. A
                        ' wage at or below 300 gives 0.
                        If (mTRABAJADOR.SueldoIntegrado > dblTopeCotizar2) Then
                            dblCPP = ((mTRABAJADOR.SueldoIntegrado - dblTopeCotizar2) * (mPERIODO.Dias + iDiasExtra - iDiasIncapacidad)) * (cpp / 100)

                        Else
                            dblCPP = 0
                        End If

                        Dim dblPDP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasExtra - iDiasIncapacidad) * (pdp / 100)
                        Dim dblCRPP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasExtra - iDiasIncapacidad) * (crpp / 100)
                        ' Work risk, disability, daycare and old-age use days net of both
                        ' incapacity and other absences. Example: 15 - (2 + 1) = 12 days.
                        Dim dblCRT As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasExtra - (iDiasIncapacidad + iDiasAbono)) * (rt / 100)
                        Dim dblPIVP As Double
                        ' At or above 25 times the base, the capped wage base × ivst replaces the
                        ' worker's integrated wage.
                        If mTRABAJADOR.SueldoIntegrado >= dblTopeCotizar Then
                            dblPIVP = (dblSMGD * ivst) * (mPERIODO.Dias - (iDiasIncapacidad + iDiasAbono)) * (ivp / 100)
                        Else
                            dblPIVP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasExtra - (iDiasIncapacidad + iDiasAbono)) * (ivp / 100))
                        End If
                        Dim dblPGUARD As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasExtra - (iDiasIncapacidad + iDiasAbono)) * (guard / 100)

                        'PROVISION CV
                        If (mTRABAJADOR.SueldoIntegrado >= dblTopeCotizar) Then
                            ' Uses the same ceiling rule for old-age. The APINF figure on the next
                            ' line is computed from DNOM + DPEND instead of period days.
                            dblProvisionCV = ((dblSMGD * ivst) * (mPERIODO.Dias + iDiasExtra - (iDiasIncapacidad + iDiasAbono))) * (cvp / 100)
                            dblProvisionAPINF = (dblSMGD * ivst) * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + iDiasExtra) * (apinf / 100)
                        Else
                            dblProvisionCV = ((mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasExtra - (iDiasIncapacidad + iDiasAbono))) * (cvp / 100))
                            dblProvisionAPINF = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + iDiasExtra) * (apinf / 100)
                        End If

                        ' PROIV and PROCV repeat two of the eight parts that PIMSP sums.
                        mCONCEPTOS("PROIV").Total = dblPIVP
                        mCONCEPTOS("PROCV").Total = dblProvisionCV
                        mCONCEPTOS("PIMSP").Total = dblCFP + dblCPP + dblPDP + dblCRPP + dblCRT + dblPIVP + dblPGUARD + dblProvisionCV
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the INFONAVIT provision at 5% of the integrated wage times the period days, plus an
    ''' extra day, minus DAUS.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PINFP_PROVISION_INFONAVIT_
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iDiasMes As Integer
                        Dim iDiasExtra As Integer
                        Dim iDiasCalculado As Integer

                        iDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        iDiasExtra = 0

                        ' The extra day applies only when all of these hold: the month of the
                        ' period start has 31 days, the category starts with "Q", IsMesFin is set,
                        ' the worker type starts with "C", and PagoConfianza is on.
                        If iDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And _
                           Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            iDiasExtra = 1
                        End If
                        iDiasCalculado = mCONCEPTOS("DAUS").Total
                        ' .Dias is the period's Dias. Example: wage 400, 15 days, 1 extra day and
                        ' DAUS 2 give 400 × 14 × 0.05 = 280.
                        mCONCEPTOS("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + iDiasExtra - iDiasCalculado) * 0.05
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the year-end bonus for this period's days, at the bonus-days-per-year rate of the
    ''' worker's type and seniority row.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PROAG_PROVISION_AGUINALDO_
        Try
            With mCONCEPTOS
                ' Completed years of service plus one, so the first year of service looks up
                ' row 1. A hire in December evaluated the next January gives 0 + 1 = 1.
                Dim iAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The seniority value is compared as quoted text. With no matching row, the
                ' provision stays 0 and PROAG is written as 0.
                Dim drTemp() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iAntiguedad & "'")
                Dim iDiasAguinaldo As Integer
                Dim dblProvision As Double
                If (drTemp.Length > 0) Then
                    iDiasAguinaldo = drTemp(0).Item("dias_aguinaldo")
                    ' Integer / Integer gives a Double in VB, so the daily fraction is not
                    ' truncated. Example: 15 bonus days, 15 paid days and a daily wage of 300 give
                    ' 15/365 × 15 × 300 ≈ 184.93.
                    dblProvision = (iDiasAguinaldo / 365) * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("PROAG").Total = dblProvision
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but it adds the INFONAVIT-style
    ''' extra day and writes AGUI instead.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_AGUI_PROVISION_AGUINALDO_
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim iDiasMes As Integer
                        Dim iDiasExtra As Integer
                        Dim drTemp() As DataRow
                        Dim iAntiguedad As Integer
                        Dim iDiasAguinaldo As Integer
                        Dim dblProvision As Double

                        iDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        iDiasExtra = 0
                        ' Same five conditions for the extra day as c_PINFP_PROVISION_INFONAVIT_.
                        If iDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And _
                           Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            iDiasExtra = 1
                        End If

                        iAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        drTemp = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iAntiguedad & "'")
                        If (drTemp.Length > 0) Then
                            iDiasAguinaldo = drTemp(0).Item("dias_aguinaldo")
                            ' Example: with the extra day, 15/365 × 16 × 300 ≈ 197.26, against
                            ' 184.93 without it.
                            dblProvision = (iDiasAguinaldo / 365) * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + iDiasExtra) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS("AGUI").Total = dblProvision
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

End Class
