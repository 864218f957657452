' Works out day counts for payroll concepts for one worker in one period, and writes each result
' into that worker's concept collection instead of returning it. The concepts are sick-leave
' classes, permits, delays, suspensions, rest days and a combined absence total. Most methods
' follow the same path: a hand-captured value wins; otherwise, when the global PagoVigencia
' setting is "NO", a date window is taken from the period's cut dates or regular dates, its start
' is moved to the worker's last movement date if that date falls inside it, and the matching rows
' of a shared global table are counted. The combined total reads values the per-type methods leave
' in the collection, so it must run after them. Any exception is shown in a message box and the
' run carries on.
Imports System.Math
Imports System.Windows.Forms
Imports Espirit.Constantes
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_UTILES
Imports LORVAVEX.ESPIRIT.MOD_ACCESO_DATOS
Imports LORVAVEX.ESPIRIT.MOD_EVENTOS_NOMINA

Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts incapacity rows of classification E in the payment window and stores the count in
    ''' both Cap1 and Total of DINCAP. The Function declares no return type and never returns a
    ''' value, so callers read the result from the concept collection.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
               )
        Try
            ' CON, CONCEPTOS and PERIODO are local aliases of the parameters, and every write to a
            ' concept goes through CONCEPTOS into the caller's collection.
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0

            ' A captured concept keeps its hand-entered Cap1 as its Total and skips the table
            ' lookup, so a manual entry always overrides the computed count.
            If CONCEPTOS("DINCAP").Capturado = True Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", neither Cap1 nor Total is touched
                ' here, so both keep the values they already held.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dtPAGO_INI_EVE As Date
                    Dim dtPAGO_FIN_EVE As Date
                    ' Setting "A" uses the period's cut dates as the window; any other value falls
                    ' back to the period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                    Else
                        dtPAGO_INI_EVE = PERIODO.FechaInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaFinal
                    End If

                    ' If the worker's last movement date lies inside the window, counting starts
                    ' from that date. For example, a window of 01/03 to 15/03 with a last movement
                    ' on 10/03 becomes 10/03 to 15/03, so an event dated 08/03 is not counted. A
                    ' date outside the window leaves the window unchanged.
                    If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                        dtPAGO_INI_EVE = CON.FechaUltimoMov
                    End If

                    ' Both bounds are inclusive, and the dates go into the filter as
                    ' day/month/year text. Each matching row counts as one day, so two rows with
                    ' the same date add two days.
                    Dim strFILTRO As String = "(CLAVE_TRABAJADOR='" & CON.Clave.Trim & "') and (FECHA>='" & Format(dtPAGO_INI_EVE, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtPAGO_FIN_EVE, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    ' Select on the shared gdtINCAPACIDADES table returns an empty array when
                    ' nothing matches, which gives zero days.
                    Dim drINCAPACIDAD() As DataRow = gdtINCAPACIDADES.Select(strFILTRO)
                    dias = drINCAPACIDAD.Length
                    ' Payroll type "1" is limited to 6 days, so 8 matching rows give 6; other
                    ' payroll types keep the full count.
                    If CON.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                        dias = 6
                    End If
                    ' This check sits inside a branch that already required PagoVigencia = "NO",
                    ' so the 15-day limit applies on every computed path. For payroll type "1" the
                    ' 6-day limit above is reached first.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If dias > 15 Then
                            dias = 15
                        End If
                    End If
                    ' Cap1 and Total both receive the count, so later steps see the same figure
                    ' whichever field they read.
                    CONCEPTOS("DINCAP").Cap1 = dias
                    CONCEPTOS("DINCAP").Total = dias
                End If
            End If

        Catch ex As Exception
            ' The message names the method. Whatever was assigned before the exception stays in
            ' the concept.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the DINCAP path but counts classification M rows into DIASM. It applies the 6-day
    ''' limit for payroll type "1" and has no 15-day limit.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
               )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0

            If CONCEPTOS("DIASM").Capturado = True Then
                CONCEPTOS("DIASM").Total = CONCEPTOS("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dtPAGO_INI_EVE As Date
                    Dim dtPAGO_FIN_EVE As Date
                    ' Incapacity counters choose their window with TipoCorteIncapacidades, which
                    ' is a separate setting from the one used for absences.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                    Else
                        dtPAGO_INI_EVE = PERIODO.FechaInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaFinal
                    End If

                    If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                        dtPAGO_INI_EVE = CON.FechaUltimoMov
                    End If

                    ' Only rows with tipo 'I' and classification 'M' for this worker key, dated
                    ' inside the window, are matched.
                    Dim strFILTRO As String = "(CLAVE_TRABAJADOR='" & CON.Clave.Trim & "') and (FECHA>='" & Format(dtPAGO_INI_EVE, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtPAGO_FIN_EVE, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    Dim drINCAPACIDAD() As DataRow = gdtINCAPACIDADES.Select(strFILTRO)
                    dias = drINCAPACIDAD.Length
                    If CON.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                        dias = 6
                    End If
                    CONCEPTOS("DIASM").Cap1 = dias
                    CONCEPTOS("DIASM").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the DINCAP path for classification T rows into DIAST. It applies only the 6-day
    ''' limit for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
               )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0

            If CONCEPTOS("DIAST").Capturado = True Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dtPAGO_INI_EVE As Date
                    Dim dtPAGO_FIN_EVE As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                    Else
                        dtPAGO_INI_EVE = PERIODO.FechaInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaFinal
                    End If

                    If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                        dtPAGO_INI_EVE = CON.FechaUltimoMov
                    End If

                    Dim strFILTRO As String = "(CLAVE_TRABAJADOR='" & CON.Clave.Trim & "') and (FECHA>='" & Format(dtPAGO_INI_EVE, "dd/MM/yyyy") & "' and FECHA<='" & Format(dtPAGO_FIN_EVE, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    Dim drINCAPACIDAD() As DataRow = gdtINCAPACIDADES.Select(strFILTRO)
                    dias = drINCAPACIDAD.Length
                    ' For example, 9 matching rows stay 9 for other payroll types and become 6 for
                    ' payroll type "1".
                    If CON.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                        dias = 6
                    End If
                    CONCEPTOS("DIAST").Cap1 = dias
                    CONCEPTOS("DIAST").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'O' rows in gdtFALTAS into DIASO. The window is chosen with TipoCorteAusentismo
    ''' rather than the incapacity setting.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0

            If CONCEPTOS("DIASO").Capturado = True Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dtPAGO_INI_EVE As Date
                    Dim dtPAGO_FIN_EVE As Date
                    ' "A" selects the cut dates; any other value selects the regular period dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                    Else
                        dtPAGO_INI_EVE = PERIODO.FechaInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaFinal
                    End If

                    If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                        dtPAGO_INI_EVE = CON.FechaUltimoMov
                    End If

                    ' In gdtFALTAS the worker key is column cve146 and the event date is fha194.
                    ' The bounds are inclusive, as in the incapacity filters.
                    Dim strFILTRO As String = "(cve146='" & CON.Clave.Trim & "') and (fha194>='" & Format(dtPAGO_INI_EVE, "dd/MM/yyyy") & "' and fha194<='" & Format(dtPAGO_FIN_EVE, "dd/MM/yyyy") & "') and (tipo ='O')"
                    Dim drFALTAS() As DataRow = gdtFALTAS.Select(strFILTRO)

                    ' The number of matching rows is taken as the number of days, with no check
                    ' for repeated dates.
                    dias = drFALTAS.Length
                    If CON.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                        dias = 6
                    End If

                    ' DAUS later sums the Cap1 fields and the Total fields of this concept
                    ' separately, so both receive the same count.
                    CONCEPTOS("DIASO").Cap1 = dias
                    CONCEPTOS("DIASO").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the DIASO path for tipo 'P' rows into DIASP, including the 6-day limit for payroll
    ''' type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0

            If CONCEPTOS("DIASP").Capturado = True Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dtPAGO_INI_EVE As Date
                    Dim dtPAGO_FIN_EVE As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                    Else
                        dtPAGO_INI_EVE = PERIODO.FechaInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaFinal
                    End If

                    If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                        dtPAGO_INI_EVE = CON.FechaUltimoMov
                    End If

                    ' Only the tipo code 'P' distinguishes this count from the other gdtFALTAS
                    ' counters.
                    Dim strFILTRO As String = "(cve146='" & CON.Clave.Trim & "') and (fha194>='" & Format(dtPAGO_INI_EVE, "dd/MM/yyyy") & "' and fha194<='" & Format(dtPAGO_FIN_EVE, "dd/MM/yyyy") & "') and (tipo ='P')"
                    Dim drFALTAS() As DataRow = gdtFALTAS.Select(strFILTRO)

                    dias = drFALTAS.Length
                    If CON.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                        dias = 6
                    End If

                    CONCEPTOS("DIASP").Cap1 = dias
                    CONCEPTOS("DIASP").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the DIASO path for tipo 'R' rows into DIASR. Each row counts as a full day, and
    ''' payroll type "1" is limited to 6.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
               )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0

            If CONCEPTOS("DIASR").Capturado = True Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dtPAGO_INI_EVE As Date
                    Dim dtPAGO_FIN_EVE As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                    Else
                        dtPAGO_INI_EVE = PERIODO.FechaInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaFinal
                    End If

                    If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                        dtPAGO_INI_EVE = CON.FechaUltimoMov
                    End If

                    Dim strFILTRO As String = "(cve146='" & CON.Clave.Trim & "') and (fha194>='" & Format(dtPAGO_INI_EVE, "dd/MM/yyyy") & "' and fha194<='" & Format(dtPAGO_FIN_EVE, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Dim drFALTAS() As DataRow = gdtFALTAS.Select(strFILTRO)

                    dias = drFALTAS.Length
                    If CON.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                        dias = 6
                    End If

                    CONCEPTOS("DIASR").Cap1 = dias
                    CONCEPTOS("DIASR").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the DIASO path for tipo 'S' rows into DIASS, with the same window rules and the same
    ''' 6-day limit.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
               )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0

            If CONCEPTOS("DIASS").Capturado = True Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dtPAGO_INI_EVE As Date
                    Dim dtPAGO_FIN_EVE As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                    Else
                        dtPAGO_INI_EVE = PERIODO.FechaInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaFinal
                    End If

                    If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                        dtPAGO_INI_EVE = CON.FechaUltimoMov
                    End If

                    Dim strFILTRO As String = "(cve146='" & CON.Clave.Trim & "') and (fha194>='" & Format(dtPAGO_INI_EVE, "dd/MM/yyyy") & "' and fha194<='" & Format(dtPAGO_FIN_EVE, "dd/MM/yyyy") & "') and (tipo ='S')"
                    Dim drFALTAS() As DataRow = gdtFALTAS.Select(strFILTRO)

                    dias = drFALTAS.Length
                    If CON.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                        dias = 6
                    End If

                    CONCEPTOS("DIASS").Cap1 = dias
                    CONCEPTOS("DIASS").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS from the values those concepts already
    ''' hold. The per-type methods must therefore run for this worker first, or the sum uses
    ''' whatever the concepts held before. There is no captured-value check here, so DAUS is
    ''' overwritten whenever PagoVigencia is "NO" and left untouched otherwise.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos( _
               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
               )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtPAGO_INI_EVE As Date
                Dim dtPAGO_FIN_EVE As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                    dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                Else
                    dtPAGO_INI_EVE = PERIODO.FechaInicial
                    dtPAGO_FIN_EVE = PERIODO.FechaFinal
                End If

                If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                    dtPAGO_INI_EVE = CON.FechaUltimoMov
                End If

                ' Cap1 values and Total values are summed separately. A captured concept
                ' contributes its hand-entered Cap1 to both sums. For example, DIASF 3, DIASO 1,
                ' DIASP 2, DIASR 0 and DIASS 1 give 7 in both fields.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's own 'PE' absence rows from CON.GetAusentismos within the regular period
    ''' dates. Unlike the other methods, it ignores PagoVigencia, the cut-date settings and the last
    ''' movement date, applies no day limit, writes only Total, and is not Overridable.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial( _
              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
              )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dtCON_Ausen As DataTable
            Dim dias As Integer = 0

            If CONCEPTOS("DPE").Capturado = True Then
                CONCEPTOS("DPE").Total = CONCEPTOS("DPE").Cap1
            Else
                ' The absences come from the worker object itself, not from a shared global table.
                dtCON_Ausen = CON.GetAusentismos
                ' If the worker has no absence table, the count stays 0.
                If Not dtCON_Ausen Is Nothing Then
                    ' This filter uses the #month/day/year# date literals of the DataTable
                    ' expression syntax, unlike the text dates in the other filters. The IN list
                    ' holds only 'PE'.
                    Dim strFILTRO As String = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                                     Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    Dim dtDatos() As DataRow = dtCON_Ausen.Select(strFILTRO)
                    dias = dtDatos.Length
                End If
                ' Total is written even when no table was found, so any earlier DPE value is
                ' replaced by 0.
                CONCEPTOS("DPE").Total = dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'C' rows of gdtAUSENTISMOSc into DIASC.Total only. There is no payroll-type
    ''' limit, and Cap1 keeps whatever it held.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0

            If CONCEPTOS("DIASC").Capturado = True Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dtPAGO_INI_EVE As Date
                    Dim dtPAGO_FIN_EVE As Date
                    ' The window rules match the other absence counters: cut dates when the
                    ' setting is "A", then the start moves to the last movement date when that
                    ' date falls inside.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                    Else
                        dtPAGO_INI_EVE = PERIODO.FechaInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaFinal
                    End If

                    If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                        dtPAGO_INI_EVE = CON.FechaUltimoMov
                    End If

                    ' gdtAUSENTISMOSc is queried on the same cve146 and fha194 columns as
                    ' gdtFALTAS.
                    Dim strFILTRO As String = "(cve146='" & CON.Clave.Trim & "') and (fha194>='" & Format(dtPAGO_INI_EVE, "dd/MM/yyyy") & "' and fha194<='" & Format(dtPAGO_FIN_EVE, "dd/MM/yyyy") & "') and (tipo ='C')"
                    Dim drAUSENTISMO() As DataRow = gdtAUSENTISMOSc.Select(strFILTRO)
                    dias = drAUSENTISMO.Length
                    ' Only Total is assigned, so Cap1 keeps any earlier value.
                    CONCEPTOS("DIASC").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'D' rows of gdtAUSENTISMOSc into DDESC.Total with the same window rules as
    ''' DIASC. There is no payroll-type limit, and Cap1 is not written.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                )
        Try
            Dim CON = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim dias As Integer = 0

            If CONCEPTOS("DDESC").Capturado = True Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dtPAGO_INI_EVE As Date
                    Dim dtPAGO_FIN_EVE As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtPAGO_INI_EVE = PERIODO.FechaCorteInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaCorteFinal
                    Else
                        dtPAGO_INI_EVE = PERIODO.FechaInicial
                        dtPAGO_FIN_EVE = PERIODO.FechaFinal
                    End If

                    If CON.FechaUltimoMov >= dtPAGO_INI_EVE And CON.FechaUltimoMov <= dtPAGO_FIN_EVE Then
                        dtPAGO_INI_EVE = CON.FechaUltimoMov
                    End If

                    ' Each matching row is one rest day; rows on the same date each count.
                    Dim strFILTRO As String = "(cve146='" & CON.Clave.Trim & "') and (fha194>='" & Format(dtPAGO_INI_EVE, "dd/MM/yyyy") & "' and fha194<='" & Format(dtPAGO_FIN_EVE, "dd/MM/yyyy") & "') and (tipo ='D')"
                    Dim drAUSENTISMO() As DataRow = gdtAUSENTISMOSc.Select(strFILTRO)
                    dias = drAUSENTISMO.Length
                    CONCEPTOS("DDESC").Total = dias
                End If
            End If

        Catch ex As Exception
            ' The exception is swallowed after the message, so the calculation carries on and
            ' DDESC keeps its previous Total.
            MessageBox.Show("c_DDESC_DiasDeDescanso : " + ex.Message)
        End Try
    End Function
End Class
