' Computes day-count payroll concepts for one worker and one pay period, and stores each result in
' the matching entry of the concept collection (Cap1 and/or Total) rather than returning it. Most
' routines follow the same path. They keep a manually captured value if there is one, pick a date
' window from the global parameters in gPARAMS02, and move its start to the worker's last movement
' date. They then count matching rows in a preloaded shared DataTable (gdtAUSENTISMOSc, gdtFALTAS
' or gdtINCAPACIDADES), apply a cap and write the count. c_DAUS_DiasDeAusentismos only adds up
' values that other routines have already written, so it must run after the DIASF, DIASO, DIASP,
' DIASR and DIASS concepts are filled. Each routine catches its own errors and shows them in a
' message box, leaving its concept as it stood when the error occurred.
Option Strict Off
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_ACCESO_DATOS02
Imports MinetraLogic.TypesHelper
Imports Microsoft.VisualBasic
Imports MinetraCore
Imports MinetraLogic
Imports MinetraLogic.CompilationHelper

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DPXP_DiasPermisoPaternidad
    '
    '   DESCRIPCION: Pago de Dias de Permiso de Paternidad
    '               
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts the worker's rows of type 'PP' in gdtAUSENTISMOSc inside the window and writes
        ' the count to both Cap1 and Total of DPXP. Unlike the other absence routines here, it has
        ' neither a gPARAMS02.PagoVigencia check nor a cap. It therefore recalculates on every
        ' call unless the concept was captured.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DPXP As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        ' A captured concept holds a hand-entered figure in Cap1. Copying it into
                        ' Total and leaving at once keeps that figure from being overwritten by
                        ' the row count below.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Exit Function
                        End If


                        ' TipoCorteAusentismo "A" selects the period's cut dates. Any other value
                        ' selects the period's ordinary start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                            lFECHA_FINAL = mPERIODO.FechaCorteFinal
                        Else
                            lFECHA_INICIAL = mPERIODO.FechaInicial
                            lFECHA_FINAL = mPERIODO.FechaFinal
                        End If

                        ' If the worker's last movement date falls inside the window, counting
                        ' starts on that date, so earlier days are ignored. Example: a window from
                        ' day 1 to day 15 with a movement on day 10 becomes day 10 to day 15. A
                        ' movement date outside the window leaves the window as it was.
                        If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                            mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                            lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Builds a DataTable.Select filter: the trimmed worker key in cve146,
                        ' fha194 between the two window dates, and tipo 'PP'. The dates are
                        ' written as quoted text in dd/MM/yyyy form, the same form every gdt*
                        ' filter in this class uses.
                        lSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                " and (fha194>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                " and fha194<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                ") and (tipo ='PP')"

                        ' Select filters the in-memory global table only, so gdtAUSENTISMOSc has
                        ' to be loaded before this runs. If it is not, the exception goes to the
                        ' Catch below.
                        rows = gdtAUSENTISMOSc.Select(lSQL)
                        ' Each matching row counts as one day, so the result is the raw row count.
                        ' Two rows on the same date count as two days.
                        DPXP = rows.Length

                        ' Both fields get the count, so sums that read Cap1 as well as sums that
                        ' read Total see the computed value.
                        mCONCEPTOS.Item("DPXP").Cap1 = DPXP
                        mCONCEPTOS.Item("DPXP").Total = DPXP

                    End With
                End With
            End With

        Catch ex As Exception
            ' Any failure, such as an unloaded table or a filter column the table lacks, is shown
            ' with the routine name and then swallowed. The payroll run carries on with DPXP
            ' holding whatever it held before.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function
    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DINCAP_DiasIncapacidadEG
    '
    '   DESCRIPCION: Pago de Dias de Incapacidad EG
    '               
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts gdtINCAPACIDADES rows with tipo 'I' and clasificacion 'E' for the worker in the
        ' window, then caps the count by the period category. The work happens only when
        ' PagoVigencia is "NO". For any other value the concept is neither zeroed nor recalculated
        ' and keeps its earlier Cap1 and Total.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DINCAP As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                            Exit Function
                        End If

                        ' This guard wraps the whole calculation, including the final writes. That
                        ' is why a different PagoVigencia setting leaves DINCAP untouched instead
                        ' of writing zero.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            ' Incapacity routines read TipoCorteIncapacidades, a switch separate
                            ' from TipoCorteAusentismo. Incapacities and absences can therefore
                            ' use different windows in the same run.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The incapacity table uses the column names CLAVE_TRABAJADOR and
                            ' FECHA instead of cve146 and fha194. The extra clasificacion test is
                            ' the only thing that separates this count from those in DIASM and
                            ' DIAST.
                            lSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (FECHA>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                    " and FECHA<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                    ") and (tipo ='I')" & _
                                    " and (clasificacion = 'E')"

                            rows = gdtINCAPACIDADES.Select(lSQL)
                            DINCAP = rows.Length
                            '---------------------------------SINDICALIZADOS
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And DINCAP > 6 Then
                                ' Mid(Categoria, 1, 1) is the category's first character. Example:
                                ' 9 matching rows with a category starting with "S" gives 6, while
                                ' 4 rows stay 4.
                                DINCAP = 6
                            End If
                            '---------------------------------CONFIANZA
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                               mTRABAJADOR.CategoriaFactor = "C" _
                                And gPARAMS02.PagoConfianza = True _
                                And DINCAP > 15 Then
                                ' All four conditions must hold for this cap to apply. Example: 20
                                ' rows under a "Q" category with CategoriaFactor "C" gives 15, but
                                ' with PagoConfianza False the count stays 20. The "S" and "Q"
                                ' caps test different first characters, so at most one of them
                                ' applies.
                                DINCAP = 15
                            End If

                            ' The capped value goes into Cap1 as well as Total. A later
                            ' recalculation therefore sees the capped figure, not the raw row
                            ' count.
                            mCONCEPTOS.Item("DINCAP").Cap1 = DINCAP
                            mCONCEPTOS.Item("DINCAP").Total = DINCAP
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' The message names the routine so that the failing concept can be identified. DINCAP
            ' keeps its previous values after a failure.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try

    End Function
    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DIASM_DiasIncapacidadMaternidad
    '
    '   DESCRIPCION: Pago de Dias de Incapacidad de Maternidad
    '               
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Does the same work as c_DINCAP_DiasIncapacidadEG but with clasificacion 'M'. It repeats
        ' the same window logic and the same 6 and 15 caps. A change to the cap rules has to be
        ' made separately in each of the three incapacity routines.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIASM As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                            Exit Function
                        End If
                        ' When PagoVigencia is not "NO", nothing below runs and DIASM keeps its
                        ' earlier values.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            ' The window moves forward to FechaUltimoMov only when that date lies
                            ' between the two window ends, both ends included.
                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            lSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (FECHA>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                    " and FECHA<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                    ") and (tipo ='I')" & _
                                    " and (clasificacion = 'M')"

                            ' Counts the matching incapacity rows, one per day, with no removal of
                            ' duplicate dates.
                            rows = gdtINCAPACIDADES.Select(lSQL)
                            DIASM = rows.Length
                            '---------------------------------SINDICALIZADOS
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And DIASM > 6 Then
                                ' Example: 10 rows for a category starting with "S" gives 6.
                                DIASM = 6
                            End If
                            '---------------------------------CONFIANZA
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                               mTRABAJADOR.CategoriaFactor = "C" _
                                And gPARAMS02.PagoConfianza = True _
                                And DIASM > 15 Then
                                ' Example: 18 rows under category "Q" with factor "C" and
                                ' PagoConfianza True gives 15.
                                DIASM = 15
                            End If

                            ' Cap1 and Total receive the same value, so DIASM is consistent in
                            ' both fields after a successful run.
                            mCONCEPTOS.Item("DIASM").Cap1 = DIASM
                            mCONCEPTOS.Item("DIASM").Total = DIASM
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' A failure here leaves DIASM as it was and does not stop the other routines.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function
    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DIAST_DiasIncapacidadRT
    '
    '   DESCRIPCION: Pago de Dias de Incapacidad de RT
    '               
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Does the same work as the EG and maternity routines but counts clasificacion 'T'. It
        ' uses the same window, the same last-movement adjustment and the same category caps.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIAST As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                            Exit Function
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Only the clasificacion literal differs from the two previous
                            ' incapacity filters. A row with another clasificacion is counted by
                            ' none of these three routines.
                            lSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (FECHA>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                    " and FECHA<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                    ") and (tipo ='I')" & _
                                    " and (clasificacion = 'T')"

                            rows = gdtINCAPACIDADES.Select(lSQL)
                            DIAST = rows.Length
                            '---------------------------------SINDICALIZADOS
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And DIAST > 6 Then
                                ' Example: 7 rows for an "S" category gives 6.
                                DIAST = 6
                            End If
                            '---------------------------------CONFIANZA
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                               mTRABAJADOR.CategoriaFactor = "C" _
                                And gPARAMS02.PagoConfianza = True _
                                And DIAST > 15 Then
                                ' The 15-day cap needs the "Q" category, factor "C" and
                                ' PagoConfianza True together.
                                DIAST = 15
                            End If

                            mCONCEPTOS.Item("DIAST").Cap1 = DIAST
                            mCONCEPTOS.Item("DIAST").Total = DIAST
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are reported and swallowed, and DIAST stays unchanged.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function
    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DIASO_DiasPermisoSolidario
    '
    '   DESCRIPCION: Pago de Dias de Permiso Solidario
    '               
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts the worker's gdtFALTAS rows with tipo 'O' in the window. The cap here depends on
        ' the worker's ClaveTipoNomina, not on the period category, and there is no 15-day case.
        ' Runs only when PagoVigencia is "NO".
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim DIASO As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                            Exit Function
                        End If


                        ' Uses the absence window switch TipoCorteAusentismo, like the other
                        ' gdtFALTAS routines.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            lSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                    ") and (tipo ='O')"

                            ' The gdtFALTAS filter uses the same column names as gdtAUSENTISMOSc
                            ' (cve146, fha194, tipo) but reads a different table.
                            rows = gdtFALTAS.Select(lSQL)
                            DIASO = rows.Length

                            ' ClaveTipoNomina is trimmed, so a padded " 1" still matches. Example:
                            ' 8 rows on payroll type "1" gives 6; on any other type it stays 8.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASO > 6 Then
                                DIASO = 6
                            End If

                            mCONCEPTOS.Item("DIASO").Cap1 = DIASO
                            ' DAUS later adds both of these fields, so both have to be set here.
                            mCONCEPTOS.Item("DIASO").Total = DIASO
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function
    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DIASP_DiasPermisoSinSueldo
    '
    '   DESCRIPCION: Pago de Dias de Permiso Sin Sueldo
    '               
    Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Does the same work as c_DIASO_DiasPermisoSinSueldo's sibling routine but counts tipo 'P'
        ' in gdtFALTAS, with the same 6-day cap on payroll type "1". Runs only when PagoVigencia
        ' is "NO".
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim DIASP As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                            Exit Function
                        End If


                        ' Outside PagoVigencia "NO", DIASP keeps its prior values, and DAUS, when
                        ' it runs, adds those prior values.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            lSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                    ") and (tipo ='P')"

                            ' The filter matches the worker's tipo 'P' rows inside the adjusted
                            ' window.
                            rows = gdtFALTAS.Select(lSQL)
                            DIASP = rows.Length

                            ' Example: 3 rows on payroll type "1" stays 3, because the cap only
                            ' lowers counts above 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASP > 6 Then
                                DIASP = 6
                            End If

                            ' Writes the same count to Cap1 and Total.
                            mCONCEPTOS.Item("DIASP").Cap1 = DIASP
                            mCONCEPTOS.Item("DIASP").Total = DIASP
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DIASR_DiasRetardo
    '
    '   DESCRIPCION: Pago de Dias de Retardo
    '               
    Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts gdtFALTAS rows with tipo 'R' in the window, with the same 6-day cap on payroll
        ' type "1" and the same PagoVigencia "NO" guard as the other gdtFALTAS routines.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim DIASR As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                            Exit Function
                        End If


                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            lSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                    ") and (tipo ='R')"

                            ' Each matching row counts as one day.
                            rows = gdtFALTAS.Select(lSQL)
                            DIASR = rows.Length

                            ' Example: 12 rows on payroll type "1" gives 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASR > 6 Then
                                DIASR = 6
                            End If

                            ' DAUS reads DIASR from both fields.
                            mCONCEPTOS.Item("DIASR").Cap1 = DIASR
                            mCONCEPTOS.Item("DIASR").Total = DIASR

                        End If


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function
    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DIASS_DiasSuspendido
    '
    '   DESCRIPCION: Pago de Dias de Suspendido/Amonestación Oficial féd y estatal
    '               

    Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts gdtFALTAS rows with tipo 'S' in the window, capped at 6 on payroll type "1". Its
        ' structure is identical to the DIASO, DIASP and DIASR routines, and only the tipo literal
        ' and the concept key differ.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim DIASS As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                            Exit Function
                        End If


                        ' When PagoVigencia is not "NO", DIASS is not rewritten.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            lSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                    ") and (tipo ='S')"

                            ' The filter matches the worker's tipo 'S' rows inside the adjusted
                            ' window.
                            rows = gdtFALTAS.Select(lSQL)
                            DIASS = rows.Length

                            ' The cap is applied per concept. Each of DIASO, DIASP, DIASR and
                            ' DIASS can reach 6 on its own.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASS > 6 Then
                                DIASS = 6
                            End If

                            ' Writes the same count to Cap1 and Total.
                            mCONCEPTOS.Item("DIASS").Cap1 = DIASS
                            mCONCEPTOS.Item("DIASS").Total = DIASS

                        End If


                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed, and DIASS keeps its previous values.
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DAUS_DiasDeAusentismos
    '
    '   DESCRIPCION: Pago de Dias de Ausentismo Totales
    '               
    Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Totals the absence concepts by adding the stored Cap1 values and the stored Total values
        ' of DIASF, DIASO, DIASP, DIASR and DIASS. It counts no rows itself, so it gives current
        ' figures only if those concepts were computed first in the run. It has no Capturado
        ' check, so DAUS is always overwritten whenever PagoVigencia is "NO".
        Dim DAUS As Int32
        Dim lSQL As String
        Dim rows() As System.Data.DataRow

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        DAUS = 0

                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        ' For any other PagoVigencia value, DAUS keeps whatever it held before.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Example: DIASF 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give a Cap1
                            ' of 6. Each term is capped separately upstream, so on payroll type
                            ' "1" the sum can go above 6.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + _
                                mCONCEPTOS.Item("DIASO").Cap1 + _
                                mCONCEPTOS.Item("DIASP").Cap1 + _
                                mCONCEPTOS.Item("DIASR").Cap1 + _
                                mCONCEPTOS.Item("DIASS").Cap1

                            ' Total is summed independently of Cap1. The routines above set Cap1
                            ' and Total of DIASO, DIASP, DIASR and DIASS to the same number, so
                            ' the two sums can differ only through DIASF.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + _
                                mCONCEPTOS.Item("DIASO").Total + _
                                mCONCEPTOS.Item("DIASP").Total + _
                                mCONCEPTOS.Item("DIASR").Total + _
                                mCONCEPTOS.Item("DIASS").Total

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' If any of the five keys is absent from the collection, the error surfaces here and
            ' DAUS is left unchanged.
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try

    End Function
    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DPE_DiasPermisoEspecial
    '
    '   DESCRIPCION: Pago de Dias de Permiso Especial
    '               
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mrTabla As DataTable
        Dim DPE As Integer = 0
        Dim lSQL As String
        Dim rows() As System.Data.DataRow

        ' Counts the worker's 'PE' absences from the table returned by mTRABAJADOR.GetAusentismos,
        ' not from a global table. It always uses the period's own start and end dates, with no
        ' cut-date switch, no last-movement adjustment and no PagoVigencia guard. Only Total is
        ' written, so Cap1 keeps its earlier value.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' A captured DPE keeps its hand-entered Cap1 as the Total.
                        If mCONCEPTOS.Item("DPE").Capturado Then
                            mCONCEPTOS.Item("DPE").Total = mCONCEPTOS.Item("DPE").Cap1
                            Exit Function
                        End If


                        ' The table comes from the worker object, so each call may filter
                        ' different data for different workers.
                        mrTabla = mTRABAJADOR.GetAusentismos

                        ' When no table is returned, DPE stays 0 and the Total below is set to 0
                        ' instead of being left alone.
                        If mrTabla IsNot Nothing Then

                            ' This filter uses DataColumn expression date literals between # signs
                            ' in month/day/year order. It has no worker key, because the table
                            ' already belongs to this worker. IN ('PE') matches a single type
                            ' code.
                            lSQL = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#)" &
                                    " AND " &
                                    "(fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#)" &
                                    " AND " &
                                    "(tipo_ausentismo IN ('PE'))"

                            rows = mrTabla.Select(lSQL)

                            ' One row counts as one day.
                            DPE = rows.Length

                        End If

                        ' This line sits outside the table check, so Total is written on every
                        ' uncaptured call.
                        mCONCEPTOS.Item("DPE").Total = DPE

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function
    '   TIPO : FUNCION
    '
    '   NOMBRE: c_DIASC_DiasPermisoConSueldo
    '
    '   DESCRIPCION: Pago de Dias de Permiso Con Sueldo
    '               
    Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts the worker's tipo 'C' rows in gdtAUSENTISMOSc within the adjusted window. It has
        ' the PagoVigencia guard but no cap. Only Total is written, so Cap1 of DIASC is not
        ' changed by the calculation.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim DIASC As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                            Exit Function
                        End If


                        ' When PagoVigencia is not "NO", DIASC keeps its earlier Total.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            lSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                    ") and (tipo ='C')"

                            ' Reads the same global table as DPXP and DDESC, told apart only by
                            ' the tipo literal.
                            rows = gdtAUSENTISMOSc.Select(lSQL)
                            DIASC = rows.Length

                            ' Only Total receives the count, so anything that reads DIASC's Cap1
                            ' does not see this result.
                            mCONCEPTOS.Item("DIASC").Total = DIASC

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's tipo 'D' rows in gdtAUSENTISMOSc inside the adjusted window and writes
    ''' the count to Total only. It has no cap and keeps the captured-value and PagoVigencia "NO"
    ''' rules of the other routines. Cap1 is left unchanged.
    ''' </summary>
    Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim DDESC As Int32 = 0
                        Dim lSQL As String
                        Dim rows() As System.Data.DataRow
                        Dim lFECHA_INICIAL As Date
                        Dim lFECHA_FINAL As Date

                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                            Exit Function
                        End If

                        ' For any PagoVigencia value other than "NO", DDESC keeps its previous
                        ' Total.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                lFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                lFECHA_INICIAL = mPERIODO.FechaInicial
                                lFECHA_FINAL = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= lFECHA_INICIAL And _
                                mTRABAJADOR.FechaUltimoMov <= lFECHA_FINAL Then
                                lFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The filter matches the worker key, the window dates as dd/MM/yyyy
                            ' text, and tipo 'D'.
                            lSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(lFECHA_INICIAL, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(lFECHA_FINAL, "dd/MM/yyyy") & "'" & _
                                    ") and (tipo ='D')"

                            ' Each matching row is one day of rest, and duplicate dates are
                            ' counted twice.
                            rows = gdtAUSENTISMOSc.Select(lSQL)
                            DDESC = rows.Length
                            ' Only Total is set here, so Cap1 of DDESC is not changed by the
                            ' calculation.
                            mCONCEPTOS.Item("DDESC").Total = DDESC
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are reported with the routine name and swallowed, leaving DDESC unchanged.
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

End Class
