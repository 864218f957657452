''' <summary>
''' Shows a preview of concept amounts per worker and, on export, writes each concept row of
''' dtConceptos into the table named by TablaDestino for the company and period in CveEmpresa and
''' Periodo. The caller must set the public fields before the form loads, because Form2_Load binds
''' the grid to dtReporte and the export reads dtConceptos, TablaDestino, Subir and the other
''' fields. The export builds the distinct worker list with AgrupaTrabajadores. For each worker it
''' builds an UPDATE or INSERT statement through SqlTxt and SqlNum, and it mirrors fixed concepts
''' into dbNOMCAPTURAS. CreaBitacora logs each step from the shared _descripcion field, so that text
''' must be set just before each call.
''' </summary>
Public Class Form22
    Inherits System.Windows.Forms.Form

    Public dtReporte As DataTable
    Public dtConceptos As DataTable
    Public Periodo As String
    Public CveEmpresa As String
    Public TablaDestino As String
    Public ArchivoXLS As String
    Public Subir As Integer
    Public AplicaRefCruzada As Boolean
    Public ForzaTrab As Boolean

    Private dtTrabNomi As DataTable
    Private dtConFijos As DataTable
    Private dtTrabConFijos As DataTable

    Private TableStyle1 As New DataGridTableStyle
    Private _descripcion As String
    Private _Capturado As String
    Private _scrip As String
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The calculated flag is "NO" when Subir is 0 and empty otherwise. The export recomputes
        ' it for every row, so this value only matters before the export runs. The table style's
        ' MappingName is dtReporte.TableName, so the grid applies it only to that table.
        _Capturado = IIf(Me.Subir = 0, "NO", "")

        'DECLARA LOS TABLESTYLES
        TableStyle1.MappingName = Me.dtReporte.TableName

        'DEFINICION DE EL TABLESTYLE1 
        TableStyle1.AlternatingBackColor = Color.GhostWhite
        TableStyle1.BackColor = Color.GhostWhite
        TableStyle1.ForeColor = Color.MidnightBlue
        TableStyle1.GridLineColor = Color.RoyalBlue
        TableStyle1.HeaderBackColor = Color.MidnightBlue
        TableStyle1.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        TableStyle1.HeaderForeColor = Color.Lavender
        TableStyle1.LinkColor = Color.Teal
        TableStyle1.SelectionBackColor = Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = Color.White

        Dim col0 As New DataGridTextBoxColumn
        col0.HeaderText = "Concepto"
        ' Cells holding DBNull show "XXXX" instead of an empty cell; the same applies to every
        ' column below.
        col0.NullText = "XXXX"
        col0.Width = 40
        ' MappingName must match the column name in dtReporte exactly, including the space, or the
        ' column is not shown.
        col0.MappingName = "Clave Concepto"
        col0.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(col0)

        Dim col1 As New DataGridTextBoxColumn
        col1.HeaderText = "Descripción"
        col1.NullText = "XXXX"
        col1.Width = 120
        col1.MappingName = "Descripción"
        TableStyle1.GridColumnStyles.Add(col1)

        Dim col2 As New DataGridTextBoxColumn
        col2.HeaderText = "Cap1"
        col2.NullText = "XXXX"
        col2.Width = 35
        col2.MappingName = "Cap1"
        col2.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(col2)

        Dim col3 As New DataGridTextBoxColumn
        col3.HeaderText = "Cap2"
        col3.NullText = "XXXX"
        col3.Width = 35
        col3.MappingName = "Cap2"
        col3.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(col3)

        Dim col4 As New DataGridTextBoxColumn
        col4.HeaderText = "Cap3"
        col4.NullText = "XXXX"
        col4.Width = 35
        col4.MappingName = "Cap3"
        col4.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(col4)

        Dim col5 As New DataGridTextBoxColumn
        col5.HeaderText = "Total"
        col5.NullText = "XXXX"
        col5.Width = 37
        col5.MappingName = "Total"
        col5.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(col5)

        ' Because this style defines column styles, the grid shows only these six mapped columns
        ' of dtReporte.
        DataGrid1.TableStyles.Add(TableStyle1)
        DataGrid1.DataSource = dtReporte

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Closes the form without writing anything.
        MyBase.Dispose()
    End Sub

    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click

        Dim rowTrab As DataRow
        Dim row As DataRow
        Dim rows() As DataRow
        Dim rowsTrabNomi() As DataRow
        Dim rowsConFijos() As DataRow
        Dim dsActualiza As DataSet
        Dim dtSubir As DataTable

        Try
            Me.Cursor = Cursors.WaitCursor

            dsActualiza = New DataSet("ds")

            ' The progress bar counts distinct workers, not concept rows, matching the single
            ' PerformStep per worker below.
            dtSubir = AgrupaTrabajadores()

            pbar.Value = 0
            pbar.Maximum = dtSubir.Rows.Count

            ' The destination table name is compared after trimming. dbCONFRONTA is emptied
            ' completely, and dtREVERSA_NOM only for this company and period. Any other table
            ' keeps its rows, so they can be updated instead of inserted.
            If TablaDestino.Trim = "dbCONFRONTA" Then
                _scrip = "DELETE FROM dbCONFRONTA"
                LORVAVEX.ESPIRIT.CLS_CATALOGOS.AfectaCargaMPD(_scrip)
            Else
                If TablaDestino.Trim = "dtREVERSA_NOM" Then
                    _scrip = "DELETE FROM dtREVERSA_NOM WHERE (clave_empresa = '" & CveEmpresa.Trim & "') and (clave_periodo = '" & Periodo.Trim & "')"
                    LORVAVEX.ESPIRIT.CLS_CATALOGOS.AfectaCargaMPD(_scrip)
                End If
            End If

            ' Loaded after the deletes, so for the two cleared tables every concept falls to the
            ' INSERT branch. Rows inserted during this loop are not added to dtTrabNomi, so the
            ' lookup reflects only rows that existed before the loop.
            dtTrabNomi = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetTrabajadoresCargaMPD(TablaDestino.Trim, CveEmpresa.Trim, Periodo.Trim)

            _descripcion = "MIGRACION PERCDEDUC ** INICIO **  Archivo : " & ArchivoXLS.Trim
            CreaBitacora()

            For Each rowTrab In dtSubir.Rows

                ' The fixed-concepts catalog is fetched again for every worker, not once per
                ' export.
                dtConFijos = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoConceptosFijosMPD()

                ' Selects this worker's concept rows by the trimmed key. A worker whose key in
                ' dtConceptos carries spaces may then match no rows.
                rows = dtConceptos.Select("ClaveTrabajador = '" & rowTrab("Clave").ToString.Trim & "'")

                For Each row In rows

                    _Capturado = IIf(Me.Subir = 0, "NO", "")

                    ' With Subir = 1, a row with Total 0 is flagged "NO" and any other total is
                    ' flagged "". With Subir = 0 every row is "NO". Any other Subir value gives
                    ' "".
                    If Me.Subir = 1 Then
                        If row("Total") = 0 Then
                            _Capturado = "NO"
                        End If
                    End If

                    'busca si ya existe el concepto en percdeduc
                    rowsTrabNomi = dtTrabNomi.Select("CLAVE_TRABAJADOR = '" & rowTrab("Clave").ToString.Trim & "' AND CLAVE_CONCEPTO = '" & row("ClaveConcepto").ToString.Trim & "' AND clave_empresa = '" & CveEmpresa.Trim & "' and clave_periodo = '" & Periodo.Trim & "'")
                    ' An existing row for worker, concept, company and period is updated in place.
                    ' The update resets capturado to 1 and estatus, saldo and id_prestamo to their
                    ' defaults.
                    If rowsTrabNomi.Length > 0 Then

                        _scrip = "UPDATE " & TablaDestino.Trim & " SET calculado = '" & _Capturado & "', cap1 = " & SqlNum(row("Cap1")) & ", cap2 = " & SqlNum(row("Cap2")) & ", cap3 = " & SqlNum(row("Cap3")) & ", total = " & SqlNum(row("Total")) & ", capturado = 1, estatus = '', saldo = 0, id_prestamo = 0 " & _
                                 "WHERE CLAVE_TRABAJADOR = '" & SqlTxt(rowTrab("Clave")) & "' AND CLAVE_CONCEPTO = '" & SqlTxt(row("ClaveConcepto")) & "' AND clave_empresa = '" & CveEmpresa.Trim & "' and clave_periodo = '" & Periodo.Trim & "'"

                        _descripcion = "MIGRACION PERCDEDUC, Operacion: ACTUALIZAR "

                    Else

                        ' The dtREVERSA_NOM insert omits the calculado column, so _Capturado is
                        ' not stored there. The other tables receive it.
                        If TablaDestino.Trim = "dtREVERSA_NOM" Then
                            _scrip = "INSERT INTO " & TablaDestino.Trim & " (CLAVE_PERIODO, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, cap1, cap2, cap3, total, capturado, estatus, saldo, id_prestamo, clave_empresa, exento) " & _
                                     "VALUES ('" & Periodo.Trim & "', '" & SqlTxt(rowTrab("Clave")) & "', '" & SqlTxt(row("ClaveConcepto")) & "', " & SqlNum(row("Cap1")) & ", " & SqlNum(row("Cap2")) & ", " & SqlNum(row("Cap3")) & ", " & SqlNum(row("Total")) & ", 1, '', 0, 0, '" & CveEmpresa.Trim & "',0)"
                        Else
                            _scrip = "INSERT INTO " & TablaDestino.Trim & " (CLAVE_PERIODO, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, cap1, cap2, cap3, total, capturado, estatus, saldo, id_prestamo, clave_empresa, calculado, exento) " & _
                                     "VALUES ('" & Periodo.Trim & "', '" & SqlTxt(rowTrab("Clave")) & "', '" & SqlTxt(row("ClaveConcepto")) & "', " & SqlNum(row("Cap1")) & ", " & SqlNum(row("Cap2")) & ", " & SqlNum(row("Cap3")) & ", " & SqlNum(row("Total")) & ", 1, '', 0, 0, '" & CveEmpresa.Trim & "','" & _Capturado & "',0)"
                        End If

                        _descripcion = "MIGRACION PERCDEDUC, Operacion: INSERTAR "

                    End If

                    ' Text values go through SqlTxt and numbers through SqlNum; company and period
                    ' are concatenated only trimmed.
                    LORVAVEX.ESPIRIT.CLS_CATALOGOS.AfectaCargaMPD(_scrip.Trim)

                    If Me.Subir = 1 Then
                        ' This comparison uses the untrimmed table name, unlike the ones above, so
                        ' a name with surrounding spaces skips percdeduc_creadt.
                        If TablaDestino = "dbTRABNOMI_ACT" Then
                            LORVAVEX.ESPIRIT.CLS_PERIODO.percdeduc_creadt(CveEmpresa.Trim, Periodo.Trim, rowTrab("Clave").trim, row("ClaveConcepto").trim)
                        End If
                    End If

                    '4321 GRABAR BITACORA
                    _descripcion += ", Tabla : " & TablaDestino.Trim
                    _descripcion += ", Empresa : " & CveEmpresa.Trim
                    _descripcion &= ", Trabajador : " & rowTrab("Clave").Trim
                    _descripcion += ", Periodo : " & Periodo.Trim
                    _descripcion &= ", Concepto : " & row("ClaveConcepto").Trim
                    _descripcion &= ", CAP1 : " & row("Cap1")
                    _descripcion &= ", CAP2 : " & row("Cap2")
                    _descripcion &= ", CAP3 : " & row("Cap3")
                    _descripcion &= ", TOTAL : " & row("Total")
                    ' One log entry per concept row, recording the operation, the keys and the
                    ' four amounts.
                    CreaBitacora()

                    ' Only concepts listed in the fixed-concepts catalog are also written to
                    ' dbNOMCAPTURAS.
                    rowsConFijos = dtConFijos.Select("CLAVE_CONCEPTO = '" & row("ClaveConcepto") & "'")

                    If rowsConFijos.Length > 0 Then

                        ' Loads the stored fixed captures for this company and concept, then
                        ' filters them to this worker. A match updates dbNOMCAPTURAS and no match
                        ' inserts into it.
                        dtTrabConFijos = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCapturasFijasMPD(CveEmpresa.Trim, row("ClaveConcepto").trim)
                        rowsConFijos = dtTrabConFijos.Select("CLAVE_EMPRESA = '" & CveEmpresa.Trim & "' AND CLAVE_TRABAJADOR = '" & rowTrab("Clave").trim & "' AND " & _
                                                                                " CLAVE_CONCEPTO = '" & row("ClaveConcepto") & "'")

                        If rowsConFijos.Length > 0 Then
                            _descripcion = "MIGRACION PERCDEDUC, Conceptos Fijos: ACTUALIZA "
                            _scrip = "UPDATE dbNOMCAPTURAS SET CAP1 = " & SqlNum(row("Cap1")) & ", CAP2 = " & SqlNum(row("Cap2")) & ", CAP3 = " & SqlNum(row("Cap3")) & _
                                     " WHERE (CLAVE_EMPRESA = '" & CveEmpresa.Trim & "') AND (CLAVE_TRABAJADOR = '" & SqlTxt(rowTrab("Clave")) & "') AND (CLAVE_CONCEPTO = '" & SqlTxt(row("ClaveConcepto")) & "')"
                        Else
                            _descripcion = "MIGRACION PERCDEDUC, Conceptos Fijos: INSERTAR "
                            _scrip = "INSERT INTO dbNOMCAPTURAS (CLAVE_EMPRESA, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, cap1, cap2, cap3) " & _
                                      "VALUES ('" & CveEmpresa.Trim & "', '" & SqlTxt(rowTrab("Clave")) & "', '" & SqlTxt(row("ClaveConcepto")) & "', " & SqlNum(row("Cap1")) & ", " & SqlNum(row("Cap2")) & ", " & SqlNum(row("Cap3")) & ")"
                        End If
                        ' Total is not written to dbNOMCAPTURAS, only the three captured amounts.
                        LORVAVEX.ESPIRIT.CLS_CATALOGOS.AfectaCargaMPD(_scrip.Trim)

                        _descripcion += ", Empresa : " & CveEmpresa.Trim
                        _descripcion &= ", Trabajador : " & rowTrab("Clave").Trim
                        _descripcion &= ", Concepto : " & row("ClaveConcepto").Trim
                        _descripcion &= ", CAP1 : " & row("Cap1")
                        _descripcion &= ", CAP2 : " & row("Cap2")
                        _descripcion &= ", CAP3 : " & row("Cap3")
                        CreaBitacora()

                    End If

                Next

                ' Advances once per worker after all of that worker's concepts are written.
                pbar.PerformStep()

            Next

            _descripcion = "MIGRACION PERCDEDUC ** TERMINO **"
            CreaBitacora()

            MessageBox.Show("Exportación Finalizada", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
            MyBase.Dispose()

        Catch ex As Exception

            MessageBox.Show("Error función btnexportar_Click: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns a one-column table of distinct ClaveTrabajador values in first-seen order. For
    ''' example, rows A, B, A give A, B.
    ''' </summary>
    Private Function AgrupaTrabajadores() As DataTable

        Dim dtEnviar As New DataTable
        dtEnviar.Columns.Add("Clave", GetType(String))

        Dim rowTrab As DataRow
        Dim rowTdos As DataRow
        Dim rowsYaexisten() As DataRow

        For Each rowTrab In dtConceptos.Rows

            ' The key is compared untrimmed here, so "A" and "A " count as two workers, while the
            ' export later trims both to the same filter.
            rowsYaexisten = dtEnviar.Select("Clave = '" & rowTrab("ClaveTrabajador") & "'")

            If rowsYaexisten.Length = 0 Then
                rowTdos = dtEnviar.NewRow
                rowTdos("Clave") = rowTrab("ClaveTrabajador")
                dtEnviar.Rows.Add(rowTdos)
            End If

        Next

        Return dtEnviar

    End Function

    ''' <summary>
    ''' Converts any value to text, trims it and doubles single quotes so it can sit inside a quoted
    ''' SQL literal. For example, O'Neil becomes O''Neil. DBNull or Nothing gives an empty string.
    ''' </summary>
    Private Function SqlTxt(ByVal valor As Object) As String
        Return Convert.ToString(valor).Trim.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Formats numbers with the invariant culture so the decimal separator is always a dot. For
    ''' example, 1234.5 yields "1234.5" even where regional settings use a comma. DBNull makes
    ''' Convert.ToDecimal throw, which the export's Catch reports.
    ''' </summary>
    Private Function SqlNum(ByVal valor As Object) As String
        Return Convert.ToDecimal(valor).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub CreaBitacora()

        Try
            Dim ClsParam As New LORVAVEX.ESPIRIT.CLS_PARAMETROS
            ' Keeps at most the first 2000 characters; Mid is 1-based.
            _descripcion = Mid(_descripcion, 1, 2000)
            With ClsParam
                .Bita_Fecha = Now().Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                .Bita_Usuario = LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO.Login.Trim
                ' Records the executable path and this form's Name so entries can be traced to
                ' this screen.
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With
        Catch ex As Exception
            ' Logging errors are shown but not rethrown, so the export loop continues after a
            ' failed log write.
            MessageBox.Show("CreaBitacora : " & ex.Message)
        End Try

    End Sub

End Class
