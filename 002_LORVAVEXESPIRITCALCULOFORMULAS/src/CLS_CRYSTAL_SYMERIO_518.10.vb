' Calculates per-worker payroll concept values for one period and writes them into the Cap1 and
' Total fields of the concept collection, keyed by concept code. Every method takes the same
' worker, period and concept collection, and may also read the global settings in gPARAMS02 and
' the global tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES. Day-count methods either keep
' a captured value or count matching rows inside a date window. c_DAUS needs the five absence
' counts it sums to have run first, and d_REDO needs final TOTA and DEDU totals. Every method
' catches its own exceptions, shows them in a message box and lets the caller continue.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

#Region "COMPONENTE EXCLUSIVO DEL PERIODO DE ADEEUDO"

    ''' <summary>
    ''' Fills concept "99" from CLS_CONCEPTO.GetSobreGiro and copies that figure into its Total, so
    ''' both fields carry the same amount. The function never sets a return value; the result
    ''' travels only through mCONCEPTOS.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' Because mPERIODO is the innermost With, .SecuenciaActual and .Clave are
                        ' the period's members, not the worker's. The worker key is passed
                        ' explicitly and trimmed of surrounding spaces.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1

                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed rather than rethrown, so concept "99" keeps
            ' whatever values it had before the failing step and the calculation goes on.
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PROCESOS DE TERMINACION DE CALCULO DE NOMINA"

    ''' <summary>
    ''' Rounds the TOTA total to whole units for workers whose TipoPago, trimmed and upper-cased, is
    ''' "EFECTIVO". It stores the cut-off fraction in REDO and adds that fraction to DEDU. For any
    ''' other payment type all three concepts are left untouched. It must run after TOTA and DEDU
    ''' hold their final amounts.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'REDO
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses banker's rounding, so an exact .50 goes to the
                    ' even whole number: 1234.50 becomes 1234, but 1235.50 becomes 1236.
                    Dim TOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is taken from the still-unrounded TOTA total, which is why
                    ' TOTA is overwritten only afterwards. For example, 1234.56 - 1235 = -0.44 and
                    ' 1234.30 - 1234 = 0.30.
                    Dim REDO As Double = .Item("TOTA").Total - TOTA
                    ' Rounding to two decimals removes floating-point noise from the subtraction,
                    ' for example -0.4399999 becomes -0.44.
                    REDO = Math.Round(REDO, 2)
                    .Item("REDO").Total = REDO
                    .Item("TOTA").Total = TOTA

                    ' DEDU grows by the fraction that was removed (0.30 when rounding down) and
                    ' shrinks when rounding up (-0.44). Running this method twice would round an
                    ' already whole TOTA, which gives a REDO of 0, so the second pass adds nothing
                    ' to DEDU.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DIAS DE INCIDENCIA DE LA PERCEPCION"

    ''' <summary>
    ''' Sets the DAGU total from its captured Cap1 only when the concept is marked Capturado.
    ''' Otherwise Total keeps whatever value it already had; nothing is computed here.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as DAGU, applied to concept DPTU: a captured Cap1 becomes the Total, and an
    ''' uncaptured concept is left as is.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DIAS DE AUSENTISMOS"

    ''' <summary>
    ''' Counts the worker's rows of tipo 'F' in gdtFALTAS inside the period window and stores the
    ''' count in both Cap1 and Total of DIASF. A captured DIASF wins and skips the count. When it is
    ''' not captured and PagoVigencia is anything other than "NO", DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASF As Integer = 0

                        ' A value captured by hand takes precedence over the table, and Cap1
                        ' itself is kept, so c_DAUS sums the captured figure.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim mSQL As String
                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date
                            Dim mFECHAS_AUSENTISMO As Data.DataRow()

                            ' The window comes from the period's cut-off dates when
                            ' TipoCorteAusentismo is "A", and from the period's own start and end
                            ' dates for any other value.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            ' If the worker's last movement date falls inside the window (both
                            ' ends inclusive), counting starts from that date, so absences
                            ' recorded before it are ignored. A movement date outside the window
                            ' leaves the start unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Builds a DataTable.Select filter on the trimmed worker key in
                            ' cve146, an inclusive date range on fha194 with dates written as
                            ' day/month/year, and tipo 'F'.
                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(mNEW_FECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(mNEW_FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='F')"


                            mFECHAS_AUSENTISMO = gdtFALTAS.Select(mSQL)
                            ' Each matching row counts as one day. With no matching rows the count
                            ' is 0, and that 0 still overwrites any previous Cap1 and Total.
                            mDIASF = mFECHAS_AUSENTISMO.Length

                            ' For workers whose trimmed ClaveTipoNomina is "1", the count is
                            ' capped at 6; 8 matching rows therefore store 6. Other payroll types
                            ' keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIASF > 6 Then mDIASF = 6

                            ' Cap1 and Total are both written so that c_DAUS, which sums both
                            ' fields, sees the computed count.
                            mCONCEPTOS.Item("DIASF").Cap1 = mDIASF
                            mCONCEPTOS.Item("DIASF").Total = mDIASF


                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_DIASF but for tipo 'PP' rows in gdtAUSENTISMOSc. It does not check
    ''' PagoVigencia, so an uncaptured DPXP is always recounted, and it applies no cap to the count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDPXP As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1

                        Else

                            Dim mSQL As String
                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date
                            Dim mFECHAS_AUSENTISMO As Data.DataRow()

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(mNEW_FECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(mNEW_FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='PP')"

                            ' This table uses the same cve146, fha194 and tipo columns as
                            ' gdtFALTAS, but it is a different table.
                            mFECHAS_AUSENTISMO = gdtAUSENTISMOSc.Select(mSQL)
                            mDPXP = mFECHAS_AUSENTISMO.Length

                            mCONCEPTOS.Item("DPXP").Cap1 = mDPXP
                            mCONCEPTOS.Item("DPXP").Total = mDPXP

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows of classification 'E' for the worker in gdtINCAPACIDADES and stores
    ''' the count in Cap1 and Total of DINCAP. A captured value is kept instead. Nothing is done
    ''' when the concept is not captured and PagoVigencia is not "NO". The count is capped by the
    ''' period category, as shown below.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDINCAP As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim mSQL As String
                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date
                            Dim mFECHAS_AUSENTISMO As Data.DataRow()

                            ' Incapacities choose their window with TipoCorteIncapacidades, not
                            ' the absence setting, so the two kinds of day counts can use
                            ' different date ranges.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' This table is filtered on CLAVE_TRABAJADOR and FECHA, and rows must
                            ' match both tipo 'I' and the classification letter. The dates are
                            ' still formatted as day/month/year.
                            mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                   "(FECHA>='" & Format(mNEW_FECHA_INI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mNEW_FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='I') and (clasificacion = 'E')"


                            mFECHAS_AUSENTISMO = gdtINCAPACIDADES.Select(mSQL)
                            mDINCAP = mFECHAS_AUSENTISMO.Length


                            ' Mid(...,1,1) takes the first character of the period category. When
                            ' it is "S", the count is capped at 6, so 9 rows store 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDINCAP > 6 Then mDINCAP = 6
                            ' When the category starts with "Q", the cap of 15 applies only if the
                            ' worker's CategoriaFactor is "C" and PagoConfianza is true. For
                            ' example, 18 rows store 15, but with PagoConfianza false they store
                            ' 18. Other categories get no cap.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mDINCAP > 15 Then mDINCAP = 15


                            mCONCEPTOS.Item("DINCAP").Cap1 = mDINCAP
                            mCONCEPTOS.Item("DINCAP").Total = mDINCAP
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure and caps as c_DINCAP, applied to rows of classification 'M' and to concept
    ''' DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASM As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim mSQL As String
                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date
                            Dim mFECHAS_AUSENTISMO As Data.DataRow()

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                   "(FECHA>='" & Format(mNEW_FECHA_INI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mNEW_FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='I') and (clasificacion = 'M')"


                            mFECHAS_AUSENTISMO = gdtINCAPACIDADES.Select(mSQL)
                            mDIASM = mFECHAS_AUSENTISMO.Length


                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASM > 6 Then mDIASM = 6
                            ' As in c_DINCAP, a "Q" period caps the count at 15 only for
                            ' CategoriaFactor "C" with PagoConfianza set; otherwise the raw row
                            ' count stands.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mDIASM > 15 Then mDIASM = 15


                            mCONCEPTOS.Item("DIASM").Cap1 = mDIASM
                            mCONCEPTOS.Item("DIASM").Total = mDIASM
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure and caps as c_DINCAP, applied to rows of classification 'T' and to concept
    ''' DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAST As Integer = 0

                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim mSQL As String
                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date
                            Dim mFECHAS_AUSENTISMO As Data.DataRow()

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                   "(FECHA>='" & Format(mNEW_FECHA_INI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mNEW_FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='I') and (clasificacion = 'T')"


                            mFECHAS_AUSENTISMO = gdtINCAPACIDADES.Select(mSQL)
                            mDIAST = mFECHAS_AUSENTISMO.Length


                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAST > 6 Then mDIAST = 6
                            ' The 15-day cap again needs all three conditions: a "Q" category,
                            ' CategoriaFactor "C" and PagoConfianza true.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mDIAST > 15 Then mDIAST = 15


                            mCONCEPTOS.Item("DIAST").Cap1 = mDIAST
                            mCONCEPTOS.Item("DIAST").Total = mDIAST
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as c_DIASF, including the cap of 6 for ClaveTipoNomina "1", counting tipo 'O'
    ''' rows of gdtFALTAS into concept DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASO As Integer = 0

                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim mSQL As String
                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date
                            Dim mFECHAS_AUSENTISMO As Data.DataRow()

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(mNEW_FECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(mNEW_FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='O')"

                            mFECHAS_AUSENTISMO = gdtFALTAS.Select(mSQL)
                            mDIASO = mFECHAS_AUSENTISMO.Length

                            ' With 7 matching rows and payroll type "1", DIASO stores 6; for other
                            ' payroll types it stores 7.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIASO > 6 Then mDIASO = 6

                            mCONCEPTOS.Item("DIASO").Cap1 = mDIASO
                            mCONCEPTOS.Item("DIASO").Total = mDIASO

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as c_DIASF, counting tipo 'P' rows of gdtFALTAS into concept DIASP, capped at
    ''' 6 for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASP As Integer = 0

                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim mSQL As String
                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date
                            Dim mFECHAS_AUSENTISMO As Data.DataRow()

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(mNEW_FECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(mNEW_FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='P')"

                            mFECHAS_AUSENTISMO = gdtFALTAS.Select(mSQL)
                            mDIASP = mFECHAS_AUSENTISMO.Length

                            ' The cap applies to each concept separately, so DIASP and DIASF can
                            ' each reach 6 in the same period.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIASP > 6 Then mDIASP = 6

                            mCONCEPTOS.Item("DIASP").Cap1 = mDIASP
                            mCONCEPTOS.Item("DIASP").Total = mDIASP

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as c_DIASF, counting tipo 'R' rows of gdtFALTAS into concept DIASR, capped at
    ''' 6 for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASR As Integer = 0

                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim mSQL As String
                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date
                            Dim mFECHAS_AUSENTISMO As Data.DataRow()

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(mNEW_FECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(mNEW_FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='R')"

                            mFECHAS_AUSENTISMO = gdtFALTAS.Select(mSQL)
                            mDIASR = mFECHAS_AUSENTISMO.Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIASR > 6 Then mDIASR = 6

                            mCONCEPTOS.Item("DIASR").Cap1 = mDIASR
                            mCONCEPTOS.Item("DIASR").Total = mDIASR

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as c_DIASF, counting tipo 'S' rows of gdtFALTAS into concept DIASS, capped at
    ''' 6 for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASS As Integer = 0

                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim mSQL As String
                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date
                            Dim mFECHAS_AUSENTISMO As Data.DataRow()

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(mNEW_FECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(mNEW_FECHA_FIN, "dd/MM/yyyy") & "') and " & _
                                   "(tipo ='S')"

                            mFECHAS_AUSENTISMO = gdtFALTAS.Select(mSQL)
                            mDIASS = mFECHAS_AUSENTISMO.Length

                            ' A captured DIASS never reaches this cap, because the captured branch
                            ' copies Cap1 without limiting it.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIASS > 6 Then mDIASS = 6

                            mCONCEPTOS.Item("DIASS").Cap1 = mDIASS
                            mCONCEPTOS.Item("DIASS").Total = mDIASS

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the DAUS total from the five gdtFALTAS-based day counts, so c_DIASF, c_DIASO,
    ''' c_DIASP, c_DIASR and c_DIASS must run before it. Permiso paternidad and the incapacity
    ''' counts are not included. When PagoVigencia is not "NO", DAUS is left unchanged.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDDAUS As Integer = 0

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mNEW_FECHA_INI As Date
                            Dim mNEW_FECHA_FIN As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mNEW_FECHA_INI = mPERIODO.FechaCorteInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaCorteFinal

                            Else
                                mNEW_FECHA_INI = mPERIODO.FechaInicial
                                mNEW_FECHA_FIN = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mNEW_FECHA_INI And mTRABAJADOR.FechaUltimoMov <= mNEW_FECHA_FIN Then
                                mNEW_FECHA_INI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Cap1 values are summed separately from Totals. For example, F=2,
                            ' O=0, P=1, R=3 and S=0 give 6. Because each count is capped on its
                            ' own, the sum can exceed 6, as with 6 + 6 = 12.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' Each summed concept sets its Total equal to its Cap1 when it is
                            ' captured or counted, so this sum normally matches the Cap1 sum
                            ' unless another step changes one of those Totals.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

#End Region

End Class
