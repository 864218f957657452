' Payroll day-count and exemption formulas for one worker and one period. Each method reads and
' writes entries of a concept collection looked up by string key, using each entry's Capturado
' flag, Cap1 and Total, and none of them returns a value. Absence, leave and vacation counts come
' from counting DataTable rows: the worker's own absence table or the shared gdtAUSENTISMOSc,
' gdtVACACIONES and gdtVACACIONESANTI, filtered by worker key, a date window and a type code,
' while gPARAMS02 supplies switches such as PagoVigencia and the cut-date modes. Later formulas
' read Totals that earlier ones set: DVIG and DNOM read DVAC and DIASC, SEPD reads DNOM or DVIG,
' SEPVA reads DVAA, EX49 copies 49 and EXDED reads EXEN, so the caller's order of calls decides
' the results. Every method catches its own exceptions, shows the message tagged with the method
' name in a MessageBox and carries on, leaving any entries not yet written as they were.
Imports MINETRA.FUNCIONES_GLOBALES
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_TALVITIA : Implements I_FORMULARIO


    ''' <summary>
    ''' Builds DAUS as the sum of five absence entries (DIASF, DIASO, DIASP, DIASR, DIASS): Cap1
    ''' from their Cap1 values and Total from their Totals. It runs only when PagoVigencia is "NO",
    ''' and it never consults DAUS's own Capturado flag; with any other PagoVigencia value DAUS is
    ''' left as it was. Example: DIASF Total 1 and DIASP Total 2, with the others at 0, give a DAUS
    ''' Total of 3.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS, mPERIODOc As CLS_PERIODO
            Dim i As Integer = 0
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO


            '''''''''''''''''''''''' DIAS DE AUSENTISMOS ''''''''''''''''''''''''''''''''''
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim fechaini, fechafin As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaini = mPERIODOc.FechaCorteInicial
                    fechafin = mPERIODOc.FechaCorteFinal
                Else
                    fechaini = mPERIODOc.FechaInicial
                    fechafin = mPERIODOc.FechaFinal
                End If
                If mTRABAJADORc.FechaUltimoMov >= fechaini And _
                                            mTRABAJADOR.FechaUltimoMov <= fechafin Then
                    fechaini = mTRABAJADORc.FechaUltimoMov
                End If

                ' c_DNOM_DiasDeNomina (outside its "SI" branch) and c_SEPD_SeptimoDia (when
                ' PagoVigencia is "NO") overwrite DAUS Total with an eight-entry sum that also
                ' includes DINCAP, DIASM and DIAST, so the value DAUS keeps depends on which of
                ' these methods runs last.
                mCONCEPTOSc("DAUS").Cap1 = mCONCEPTOSc("DIASF").Cap1 + mCONCEPTOSc("DIASO").Cap1 + _
                                        mCONCEPTOSc("DIASP").Cap1 + mCONCEPTOSc("DIASR").Cap1 + mCONCEPTOSc("DIASS").Cap1
                mCONCEPTOSc("DAUS").Total = mCONCEPTOSc("DIASF").Total + mCONCEPTOSc("DIASO").Total + _
                                        mCONCEPTOSc("DIASP").Total + mCONCEPTOSc("DIASR").Total + mCONCEPTOSc("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DPE Total to the captured Cap1 when Capturado is set. Otherwise it counts the worker's
    ''' absence rows of type 'PE' dated from the period's FechaInicial to FechaFinal. Unlike the
    ''' other absence counts here, it ignores PagoVigencia and the cut-date setting, and it queries
    ''' the table returned by GetAusentismos rather than a shared one.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS, mPERIODOc As CLS_PERIODO
            Dim dtp As DataTable
            Dim query As String, foundRows() As DataRow
            Dim i As Integer = 0

            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO

            ''''''''''''''''''''''' PERMISO ESPECIAL ''''''''''''''''''''''''''''''''''
            '//Se revisa si hay algun registro en la tabla de Ausentismos

            If mCONCEPTOSc("DPE").Capturado Then
                mCONCEPTOSc("DPE").Total = mCONCEPTOSc("DPE").Cap1
            Else

                ' When GetAusentismos returns Nothing, i stays 0, so DPE Total becomes 0 instead
                ' of an error being raised.
                dtp = mTRABAJADORc.GetAusentismos()
                If dtp IsNot Nothing Then
                    ' DataTable.Select expression syntax reads date literals between # signs as
                    ' month/day/year, which matches the MM/dd/yyyy format used here; both ends of
                    ' the range are inclusive.
                    query = "(fecha_ausentismo>=#" & Format(mPERIODOc.FechaInicial, "MM/dd/yyyy") & _
                            "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(mPERIODOc.FechaFinal, "MM/dd/yyyy") & _
                            "#) AND " & _
                            "(tipo_ausentismo IN (" & _
                            "'PE'" & _
                            "))"
                    ' Each matching row counts as one day, so two rows on the same date count
                    ' twice.
                    foundRows = dtp.Select(query)
                    i = foundRows.Length
                End If
                mCONCEPTOSc("DPE").Total = i
            End If


        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-leave days into DIASC. A captured Cap1 wins. Otherwise, only when PagoVigencia
    ''' is "NO", DIASC Total becomes the number of gdtAUSENTISMOSc rows for this worker with tipo
    ''' 'C' inside the date window. With PagoVigencia set to anything else and no capture, DIASC
    ''' Total keeps its earlier value, which c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina then
    ''' subtract.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS, mPERIODOc As CLS_PERIODO
            Dim i As Integer = 0
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO

            '''''''''''''''''''''' PERMISO CON SUELDO ''''''''''''''''''''''''''''''''''

            '//Se revisa si hay algun registro en la tabla de Ausentismos
            If mCONCEPTOSc("DIASC").Capturado Then
                mCONCEPTOSc("DIASC").Total = mCONCEPTOSc("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fechaini, fechafin As Date
                    Dim query As String, foundRows() As DataRow
                    ' TipoCorteAusentismo "A" selects the period's cut dates (FechaCorteInicial to
                    ' FechaCorteFinal); any other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaini = mPERIODOc.FechaCorteInicial
                        fechafin = mPERIODOc.FechaCorteFinal
                    Else
                        fechaini = mPERIODOc.FechaInicial
                        fechafin = mPERIODOc.FechaFinal
                    End If
                    ' If the worker's last movement date falls inside the window, counting starts
                    ' from that date instead. Example: a window of 01/03 to 15/03 with
                    ' FechaUltimoMov 08/03 becomes 08/03 to 15/03, while a FechaUltimoMov of 20/02
                    ' leaves the window unchanged. And evaluates both comparisons in every case.
                    If mTRABAJADORc.FechaUltimoMov >= fechaini And _
                                                mTRABAJADOR.FechaUltimoMov <= fechafin Then
                        fechaini = mTRABAJADORc.FechaUltimoMov
                    End If


                    ' The filter matches the trimmed worker key against cve146, bounds fha194 by
                    ' the window written as quoted dd/MM/yyyy text, and keeps only tipo 'C'; i is
                    ' the number of matching rows.
                    query = "(cve146='" & _
                            mTRABAJADORc.Clave.Trim() & "') and " & _
                            "(fha194>='" & _
                            Format(fechaini, "dd/MM/yyyy") & "' and fha194<='" & _
                            Format(fechafin, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='C')"
                    foundRows = gdtAUSENTISMOSc.Select(query)
                    i = foundRows.Length
                    mCONCEPTOSc("DIASC").Total = i
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days into DDESC by the same steps as the paid-leave count. A captured Cap1 wins;
    ''' otherwise, only with PagoVigencia "NO", it counts gdtAUSENTISMOSc rows for the worker with
    ''' tipo 'D' in the cut-or-period window, starting at FechaUltimoMov when that date lies inside
    ''' the window.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS, mPERIODOc As CLS_PERIODO
            Dim i As Integer = 0
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO

            '''''''''''''''''''''' DIAS DE DESCANSO '''''''''''''''''''''''''''''''''''

            '//Se revisa si hay algun registro en la tabla de Ausentismos
            If mCONCEPTOSc("DDESC").Capturado Then
                mCONCEPTOSc("DDESC").Total = mCONCEPTOSc("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fechaini, fechafin As Date
                    Dim query As String, foundRows() As DataRow
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaini = mPERIODOc.FechaCorteInicial
                        fechafin = mPERIODOc.FechaCorteFinal
                    Else
                        fechaini = mPERIODOc.FechaInicial
                        fechafin = mPERIODOc.FechaFinal
                    End If
                    If mTRABAJADORc.FechaUltimoMov >= fechaini And _
                                                mTRABAJADOR.FechaUltimoMov <= fechafin Then
                        fechaini = mTRABAJADORc.FechaUltimoMov
                    End If


                    ' Only the tipo code 'D' differs from the paid-leave filter; the window ends
                    ' are inclusive, and each row counts as one day.
                    query = "(cve146='" & _
                            mTRABAJADORc.Clave.Trim() & "') and " & _
                            "(fha194>='" & _
                            Format(fechaini, "dd/MM/yyyy") & "' and fha194<='" & _
                            Format(fechafin, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='D')"
                    foundRows = gdtAUSENTISMOSc.Select(query)
                    i = foundRows.Length
                    mCONCEPTOSc("DDESC").Total = i
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days tied to vacations into DIASX with the same window and filter steps as the
    ''' other absence counts, using tipo 'X'. It runs only when DIASX is not captured and
    ''' PagoVigencia is "NO"; otherwise DIASX Total is either the captured Cap1 or left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS, mPERIODOc As CLS_PERIODO
            Dim i As Integer = 0
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO

            '''''''''''''''''''''''''''' DIAS D X V '''''''''''''''''''''''''''''''''''''''''

            '//Se revisa si hay algun registro en la tabla de Ausentismos
            If mCONCEPTOSc("DIASX").Capturado Then
                mCONCEPTOSc("DIASX").Total = mCONCEPTOSc("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fechaini, fechafin As Date
                    Dim query As String, foundRows() As DataRow
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaini = mPERIODOc.FechaCorteInicial
                        fechafin = mPERIODOc.FechaCorteFinal
                    Else
                        fechaini = mPERIODOc.FechaInicial
                        fechafin = mPERIODOc.FechaFinal
                    End If
                    If mTRABAJADORc.FechaUltimoMov >= fechaini And _
                                                mTRABAJADOR.FechaUltimoMov <= fechafin Then
                        fechaini = mTRABAJADORc.FechaUltimoMov
                    End If


                    ' Only the tipo code 'X' differs from the paid-leave and rest-day filters.
                    query = "(cve146='" & _
                            mTRABAJADORc.Clave.Trim() & "') and " & _
                            "(fha194>='" & _
                            Format(fechaini, "dd/MM/yyyy") & "' and fha194<='" & _
                            Format(fechafin, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='X')"
                    foundRows = gdtAUSENTISMOSc.Select(query)
                    i = foundRows.Length
                    mCONCEPTOSc("DIASX").Total = i
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days into DVAC. A captured Cap1 wins; otherwise, whatever PagoVigencia says,
    ''' it counts gdtVACACIONES rows with this worker's CLAVE_TRABAJADOR, CLAVE_AUSENTISMO 'V' and
    ''' FECHA inside the window. The window is chosen by TipoCorteVacaciones rather than
    ''' TipoCorteAusentismo. c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina subtract DVAC Total, so
    ''' this count has to be current before they run.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS, mPERIODOc As CLS_PERIODO
            Dim i As Integer = 0
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO

            '''''''''''''''''''''''''''' DIAS D VACACIONES'''''''''''''''''''''''''''''''''''''''''
            If mCONCEPTOSc("DVAC").Capturado Then
                mCONCEPTOSc("DVAC").Total = mCONCEPTOSc("DVAC").Cap1
            Else

                Dim fechaini, fechafin As Date
                Dim query As String, foundRows() As DataRow
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fechaini = mPERIODOc.FechaCorteInicial
                    fechafin = mPERIODOc.FechaCorteFinal
                Else
                    fechaini = mPERIODOc.FechaInicial
                    fechafin = mPERIODOc.FechaFinal
                End If
                ' The same start-date rule as for absences applies: a FechaUltimoMov inside the
                ' window becomes its first day.
                If mTRABAJADORc.FechaUltimoMov >= fechaini And _
                                            mTRABAJADOR.FechaUltimoMov <= fechafin Then
                    fechaini = mTRABAJADORc.FechaUltimoMov
                End If

                query = "(CLAVE_TRABAJADOR='" & _
                        mTRABAJADORc.Clave.Trim() & "') and " & _
                        "(FECHA>='" & Format(fechaini, "dd/MM/yyyy") & _
                        "' and FECHA<='" & Format(fechafin, "dd/MM/yyyy") & "') and " & _
                        "(CLAVE_AUSENTISMO ='V')"
                foundRows = gdtVACACIONES.Select(query)
                i = foundRows.Length
                mCONCEPTOSc("DVAC").Total = i
            End If


        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts advance-vacation days into DVAA. A captured Cap1 wins; otherwise it counts every
    ''' gdtVACACIONESANTI row for the worker with CLAVE_AUSENTISMO 'V', whatever its date, and
    ''' writes that count into both Cap1 and Total. c_SEPVA_SepDiaVacAnticipadas divides this Total
    ''' by six.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS, mPERIODOc As CLS_PERIODO
            Dim i As Integer = 0
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO

            '''''''''''''''''''''''''''' DIAS DE VACACIONES ANTICIPADAS'''''''''''''''''''''''''''''''''''''''''
            If mCONCEPTOSc("DVAA").Capturado Then
                mCONCEPTOSc("DVAA").Total = mCONCEPTOSc("DVAA").Cap1
            Else

                Dim fechaini, fechafin As Date
                Dim query As String, foundRows() As DataRow
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fechaini = mPERIODOc.FechaCorteInicial
                    fechafin = mPERIODOc.FechaCorteFinal
                Else
                    fechaini = mPERIODOc.FechaInicial
                    fechafin = mPERIODOc.FechaFinal
                End If
                If mTRABAJADORc.FechaUltimoMov >= fechaini And _
                                            mTRABAJADOR.FechaUltimoMov <= fechafin Then
                    fechaini = mTRABAJADORc.FechaUltimoMov
                End If

                query = "(CLAVE_TRABAJADOR = '" & _
                        mTRABAJADORc.Clave.Trim() & "') and " & _
                        "(CLAVE_AUSENTISMO ='V')"
                foundRows = gdtVACACIONESANTI.Select(query)
                i = foundRows.Length

                ' Unlike the other counts, Cap1 is also overwritten with the computed count, so a
                ' later read of DVAA Cap1 sees the computed count.
                mCONCEPTOSc("DVAA").Cap1 = i
                mCONCEPTOSc("DVAA").Total = i
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out DVIG. A captured Cap1 wins. Otherwise it is the worker's DiasTrabajados minus the
    ''' DVAC, DIASC and DPXP Totals, so those entries have to be computed first. With PagoVigencia
    ''' "NO", a period Categoria starting with "Q" and at least 15 absence days, DVIG is forced to
    ''' 15, and the result is then floored at 0. c_DNOM_DiasDeNomina may later replace DVIG Total
    ''' when DNOM is captured.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrabajadosRestar As Double = 0.0#, diasNoTrabajados As Double = 0.0#
        Try

            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO

            mCONCEPTOSc = mCONCEPTOS
            If mCONCEPTOSc("DVIG").Capturado Then
                mCONCEPTOSc("DVIG").Total = mCONCEPTOSc("DVIG").Cap1
            Else
                ' Example: DiasTrabajados 15, DVAC 3, DIASC 1 and DPXP 0 give DVIG 11.
                DiasTrabajadosRestar = mCONCEPTOSc("DVAC").Total + _
                                       mCONCEPTOSc("DIASC").Total + _
                                       mCONCEPTOSc("DPXP").Total

                ' diasNoTrabajados only feeds the 15-day test below; it is not subtracted from
                ' DVIG.
                diasNoTrabajados = mCONCEPTOSc("DIASF").Total + _
                                   mCONCEPTOSc("DIASO").Total + mCONCEPTOSc("DIASP").Total + _
                                   mCONCEPTOSc("DIASR").Total + mCONCEPTOSc("DIASS").Total

                mCONCEPTOSc("DVIG").Total = mTRABAJADORc.DiasTrabajados - DiasTrabajadosRestar

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Example: a Categoria starting with "Q" with DIASF 10 and DIASP 5 gives
                    ' diasNoTrabajados 15, so DVIG becomes 15 whatever the subtraction gave; with
                    ' 14 absence days, the subtraction result stands.
                    If Mid(mPERIODOc.Categoria, 1, 1) = "Q" And diasNoTrabajados >= 15 Then
                        mCONCEPTOSc("DVIG").Total = 15
                    End If
                End If

                ' Floors the result at zero: DiasTrabajados 2 with DVAC 3 would give -1 and ends
                ' as 0.
                If mCONCEPTOSc("DVIG").Total < 0 Then
                    mCONCEPTOSc("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " & _
                            ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out DNOM along four paths. A captured DNOM copies its Cap1 into both the DNOM and DVIG
    ''' Totals. A captured DVIG copies DVIG Total. PagoVigencia "SI" gives DiasTrabajados - DVAC +
    ''' SEPD. Any other value gives DiasTrabajados + SEPD - DVAC - DIASC - DAUS, rebuilding DAUS
    ''' from eight absence entries on the way. Because SEPD Total is read here while
    ''' c_SEPD_SeptimoDia divides DNOM Total by six, whichever of the two runs first sees the
    ''' other's earlier value.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrabajadosRestar As Double = 0.0#, diasNoTrabajados As Double = 0.0#
        Dim diasQuincena As Double = 0.0#
        Try

            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO

            mCONCEPTOSc = mCONCEPTOS

            '''''''''''''''''''''''' DIAS DE NOMINA ''''''''''''''''''''''''''''''''''
            If mCONCEPTOSc("DNOM").Capturado Then
                mCONCEPTOSc("DNOM").Total = mCONCEPTOSc("DNOM").Cap1
                ' A captured DNOM also overrides DVIG Total, replacing whatever
                ' c_DVIG_DiasTrabajados produced, and this path skips the zero floor at the end.
                mCONCEPTOSc("DVIG").Total = mCONCEPTOSc("DNOM").Cap1
            Else

                If mCONCEPTOSc("DVIG").Capturado Then
                    ' A captured DVIG is passed through unchanged, apart from the zero floor
                    ' applied at the end of the Else block.
                    mCONCEPTOSc("DNOM").Total = mCONCEPTOSc("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        mCONCEPTOSc("DNOM").Total = mTRABAJADORc.DiasTrabajados - mCONCEPTOSc("DVAC").Total
                        diasQuincena = mCONCEPTOSc("DNOM").Total
                        ' In this branch DiasTrabajadosRestar and diasNoTrabajados are still 0, so
                        ' the result is DiasTrabajados minus DVAC plus SEPD. Example: 15 - 2 + 2.5
                        ' = 15.5.
                        mCONCEPTOSc("DNOM").Total = diasQuincena - (DiasTrabajadosRestar + diasNoTrabajados) + mCONCEPTOSc("SEPD").Total
                    Else
                        ' Any PagoVigencia value other than "SI" lands here. Example:
                        ' DiasTrabajados 15 and SEPD 2.5 give diasQuincena 17.5; with DVAC 2 and
                        ' DIASC 1, DNOM is 14.5 before absences are taken off.
                        diasQuincena = mTRABAJADORc.DiasTrabajados + mCONCEPTOSc("SEPD").Total
                        DiasTrabajadosRestar = mCONCEPTOSc("DVAC").Total + _
                                               mCONCEPTOSc("DIASC").Total

                        diasNoTrabajados = mCONCEPTOSc("DIASF").Total + _
                                           mCONCEPTOSc("DINCAP").Total + _
                                           mCONCEPTOSc("DIASM").Total + _
                                           mCONCEPTOSc("DIAST").Total + _
                                           mCONCEPTOSc("DIASO").Total + _
                                           mCONCEPTOSc("DIASP").Total + _
                                           mCONCEPTOSc("DIASR").Total + _
                                           mCONCEPTOSc("DIASS").Total
                        mCONCEPTOSc("DNOM").Total = diasQuincena - (DiasTrabajadosRestar)
                        ' This first floor comes before DAUS is subtracted; the floor at the end
                        ' of the Else block catches a negative result after that subtraction.
                        If mCONCEPTOSc("DNOM").Total < 0 Then mCONCEPTOSc("DNOM").Total = 0

                        ' Each of the eight absence entries gets its Total copied into Cap1, so
                        ' the DAUS Cap1 summed next equals the sum of their Totals.
                        mCONCEPTOSc("DIASF").Cap1 = mCONCEPTOSc("DIASF").Total()
                        mCONCEPTOSc("DINCAP").Cap1 = mCONCEPTOSc("DINCAP").Total()
                        mCONCEPTOSc("DIASM").Cap1 = mCONCEPTOSc("DIASM").Total()
                        mCONCEPTOSc("DIAST").Cap1 = mCONCEPTOSc("DIAST").Total()
                        mCONCEPTOSc("DIASO").Cap1 = mCONCEPTOSc("DIASO").Total()
                        mCONCEPTOSc("DIASP").Cap1 = mCONCEPTOSc("DIASP").Total()
                        mCONCEPTOSc("DIASR").Cap1 = mCONCEPTOSc("DIASR").Total()
                        mCONCEPTOSc("DIASS").Cap1 = mCONCEPTOSc("DIASS").Total()
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                        mCONCEPTOSc("DAUS").Cap1 = mCONCEPTOSc("DINCAP").Cap1 + mCONCEPTOSc("DIASM").Cap1 + _
                                                mCONCEPTOSc("DIAST").Cap1 + mCONCEPTOSc("DIASF").Cap1 + mCONCEPTOSc("DIASO").Cap1 + _
                                                mCONCEPTOSc("DIASP").Cap1 + mCONCEPTOSc("DIASR").Cap1 + mCONCEPTOSc("DIASS").Cap1

                        ' DAUS now holds the eight-entry sums, replacing the five-entry sums that
                        ' c_DAUS_DiasDeAusentismos writes; the reassignment below yields the same
                        ' Total. DNOM then loses this DAUS Total. Example: 14.5 with DIASF 1 and
                        ' DINCAP 2 gives DAUS 3 and DNOM 11.5.
                        mCONCEPTOSc("DAUS").Total = mCONCEPTOSc("DINCAP").Total + mCONCEPTOSc("DIASM").Total + _
                                                mCONCEPTOSc("DIAST").Total + mCONCEPTOSc("DIASF").Total + mCONCEPTOSc("DIASO").Total + _
                                                mCONCEPTOSc("DIASP").Total + mCONCEPTOSc("DIASR").Total + mCONCEPTOSc("DIASS").Total

                        mCONCEPTOSc("DAUS").Total = mCONCEPTOSc("DIASF").Total + _
                                                    mCONCEPTOSc("DINCAP").Total + _
                                                    mCONCEPTOSc("DIASM").Total + _
                                                    mCONCEPTOSc("DIAST").Total + _
                                                    mCONCEPTOSc("DIASO").Total + _
                                                    mCONCEPTOSc("DIASP").Total + _
                                                    mCONCEPTOSc("DIASR").Total + _
                                                    mCONCEPTOSc("DIASS").Total

                        ''''''''''''''''''''''
                        mCONCEPTOSc("DNOM").Total = mCONCEPTOSc("DNOM").Total - mCONCEPTOSc("DAUS").Total
                    End If
                End If


                ' Applies to every path except a captured DNOM: for example, 14.5 minus an absence
                ' total of 16 ends as 0.
                If mCONCEPTOSc("DNOM").Total < 0 Then mCONCEPTOSc("DNOM").Total = 0
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & _
                            mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out SEPD. A captured Cap1 wins. Otherwise SEPD is one sixth of DNOM Total when
    ''' PagoVigencia is "NO" and one sixth of DVIG Total for any other value, written to both Cap1
    ''' and Total and set to 0 when the period has 7 days. Afterwards, with PagoVigencia "NO", DAUS
    ''' Total is rebuilt from the eight absence entries whether or not SEPD was captured.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim dt As Object
        Dim diasPeriodo As Integer = 0
        Try

            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO

            mCONCEPTOSc = mCONCEPTOS

            ''''''''''''''''''' SEPTIMO DIA '''''''''''''''''''''''''''''''''''''''
            If mCONCEPTOSc("SEPD").Capturado Then
                mCONCEPTOSc("SEPD").Total = mCONCEPTOSc("SEPD").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Example: DNOM 12 gives SEPD 2 and DVIG 13 gives about 2.1667; dt is typed
                    ' Object but holds the Double quotient.
                    dt = mCONCEPTOSc("DNOM").Total / 6

                Else
                    dt = mCONCEPTOSc("DVIG").Total / 6

                End If
                mCONCEPTOSc("SEPD").Cap1 = dt
                mCONCEPTOSc("SEPD").Total = dt

                ' Zeroing for a seven-day period applies only to a computed value; a captured SEPD
                ' keeps its Cap1 even in a seven-day period.
                If mPERIODOc.Dias = 7 Then              ''SI EL PERIODO ES SEMANAL YA NO APLICA SEPTIMO DIA
                    mCONCEPTOSc("SEPD").Cap1 = 0
                    mCONCEPTOSc("SEPD").Total = 0
                End If
            End If
            ' This sits outside the Capturado test, so it runs in both cases; it sets only DAUS
            ' Total and leaves DAUS Cap1 as it was.
            If gPARAMS02.PagoVigencia = "NO" Then
                mCONCEPTOSc("DAUS").Total = mCONCEPTOSc("DIASF").Total + _
                                            mCONCEPTOSc("DINCAP").Total + _
                                            mCONCEPTOSc("DIASM").Total + _
                                            mCONCEPTOSc("DIAST").Total + _
                                            mCONCEPTOSc("DIASO").Total + _
                                            mCONCEPTOSc("DIASP").Total + _
                                            mCONCEPTOSc("DIASR").Total + _
                                            mCONCEPTOSc("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & _
                            mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out SEPVA. A captured Cap1 wins; otherwise it is DVAA Total divided by six, so 6 days
    ''' give 1 and 4 days give about 0.6667. Unlike SEPD, it does not set Cap1 and does not check
    ''' the period length, and it reads DVAA, so the advance-vacation count has to run first.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim dt As Object
        Dim diasPeriodo As Integer = 0
        Try

            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO

            mCONCEPTOSc = mCONCEPTOS

            ''''''''''''''''''' SEPTIMO DIA '''''''''''''''''''''''''''''''''''''''
            If mCONCEPTOSc("SEPVA").Capturado Then
                mCONCEPTOSc("SEPVA").Total = mCONCEPTOSc("SEPVA").Cap1
            Else
                mCONCEPTOSc("SEPVA").Total = mCONCEPTOSc("DVAA").Total / 6
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & _
                            mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Total of each P-type concept listed in gPARAMS02.ConceptosPrevisionSocial into
    ''' concept 49, then copies 49's Total into EX49. The sum is added to 49's existing Total, which
    ''' is not cleared here, and EX49 takes whatever 49 ends up holding.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mPERIODOc As CLS_PERIODO, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim ConcPrevision As String

            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO
            mCONCEPTOSc = mCONCEPTOS


            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Both the key and ConceptosPrevisionSocial are bounded by commas, so only a whole
                ' key matches, and the last key in the list needs no trailing comma.
                ConcPrevision = "," & mCONCEPTO.Clave.Trim() & ","
                ' InStr returns the match position, or 0 when there is no match; And then works
                ' bitwise on that Integer and the Boolean converted to -1 or 0, so the test is
                ' non-zero only when the key is listed and the type is "P". Example: the list "10,
                ' 12" becomes ",10,12,", where key 12 (",12,") is found at position 4 and key 1
                ' (",1,") is not found.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", ConcPrevision) And _
                    (mCONCEPTO.TipoConcepto.Trim() = "P") Then

                    mCONCEPTOSc("49").Total += mCONCEPTO.Total
                End If
            Next
            mCONCEPTOSc("EX49").Total = mCONCEPTOSc("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces EXEN Total with the sum of Exento() over every concept of type P with a non-zero
    ''' Total, plus concept 49, which is always included whatever its type or Total. Concepts of
    ''' other types, and P-type concepts whose Total is 0, add nothing.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mPERIODOc As CLS_PERIODO, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim sumaEXENTO As Double = 0.0#
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim() = "49" Then

                    sumaEXENTO += mCONCEPTO.Exento()
                End If
            Next
            mCONCEPTOS("EXEN").Total = sumaEXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc, mPERIODOc As CLS_PERIODO, mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSc = mCONCEPTOS
            ' FactorSubcidio is taken as a percentage of EXEN Total. Example: 60 with an EXEN
            ' Total of 1000 gives EXDED 600 and EXNDE 400, and the two always add up to EXEN. When
            ' the factor is 0, EXDED and EXNDE are left as they were. EXEN is read as it stands,
            ' so c_EXEN_EXENTOS_NOMINA_ has to run first for a current value.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim FactorSubsidioc As Double = gPARAMS02.FactorSubcidio / 100
                Dim P49deduc As Double = mCONCEPTOSc("EXEN").Total * FactorSubsidioc
                Dim P49nodeduc As Double = mCONCEPTOSc("EXEN").Total - P49deduc


                mCONCEPTOSc("EXDED").Total = P49deduc               '49 deducible
                mCONCEPTOSc("EXNDE").Total = P49nodeduc             '49 no deducible
            End If


        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Passes the same three arguments on to GENERA_PERCEPCION_GRAVADA_; any exception it raises
    ''' ends here and is shown as a message tagged with this method's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


End Class
