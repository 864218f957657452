' Shows a prepared report in a styled grid and, on export, writes each employee and concept row of
' dtConceptos into the table named by TablaDestino, updating rows already present for the company
' and period and inserting the rest. Concepts listed as fixed in dbENC49 are also upserted into
' dbNOMCAPTURAS. The opener must fill the public fields before the form loads, because Form2_Load
' and btnexportar_Click read them directly. All SQL goes through PreparaComando, which binds
' values by position as @p0, @p1 and so on. Each insert or update in the loop is logged by
' CreaBitacora, which reads the shared _descripcion field, so every step sets that text before
' calling it.
Imports System.Data.SqlClient
Imports MigracionPerDeduc.LORVAVEX.ZALBENO
Imports MigracionPerDeduc.LORVAVEX.CLASES

Public Class Form2

#Region " Variables Globales "

    ''' <summary>
    ''' Holds the destination rows for this company and period, loaded once before the loop; a match
    ''' here decides update over insert.
    ''' </summary>
    Dim dtTrabNomi As New DataTable("trabnomi")
    ''' <summary>
    ''' Concept keys whose dbENC49 row has cve97 = 'B'; a concept found here is also written to
    ''' dbNOMCAPTURAS.
    ''' </summary>
    Dim dtConFijos As New DataTable("confijos")
    ''' <summary>
    ''' dbNOMCAPTURAS rows for the current company and concept, filtered in memory by employee to
    ''' choose update or insert.
    ''' </summary>
    Dim dtTrabConFijos As New DataTable("trabconfijos")

    Dim TableStyle1 As New System.Windows.Forms.DataGridTableStyle
    ''' <summary>
    ''' _descripcion is the text CreaBitacora logs, set before each call; _Capturado is the value
    ''' written to the calculado column.
    ''' </summary>
    Dim _descripcion, _Capturado As String

    ''' <summary>
    ''' dtConceptos must have the columns ClaveEmpleado, ClaveConcepto, Cap1, Cap2, Cap3 and Total,
    ''' because the export reads them by name.
    ''' </summary>
    Public dtReporte, dtConceptos As DataTable
    Public Periodo, CveEmpresa, TablaDestino, ArchivoXLS As String
    ''' <summary>
    ''' 0 makes every row's calculado "NO"; 1 makes it "" unless Total is 0, and also triggers
    ''' percdeduc_creadt when the target is dbTRABNOMI_ACT.
    ''' </summary>
    Public Subir As Integer
    Public AplicaRefCruzada As Boolean
    Public ForzaTrab As Boolean

#End Region

#Region " Eventos Formulario "

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Only a starting value; the export loop recomputes it for every concept row.
        _Capturado = IIf(Subir = 0, "NO", "")

        ' The grid applies this style only when MappingName equals the bound table's TableName, so
        ' dtReporte must be set before the form loads.
        TableStyle1.MappingName = dtReporte.TableName
        TableStyle1.AlternatingBackColor = System.Drawing.Color.GhostWhite
        TableStyle1.BackColor = System.Drawing.Color.GhostWhite
        TableStyle1.ForeColor = System.Drawing.Color.MidnightBlue
        TableStyle1.GridLineColor = System.Drawing.Color.RoyalBlue
        TableStyle1.HeaderBackColor = System.Drawing.Color.MidnightBlue
        TableStyle1.HeaderFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        TableStyle1.HeaderForeColor = System.Drawing.Color.Lavender
        TableStyle1.LinkColor = System.Drawing.Color.Teal
        TableStyle1.SelectionBackColor = System.Drawing.Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = System.Drawing.Color.White

        Dim column1 As New System.Windows.Forms.DataGridTextBoxColumn

        column1.HeaderText = "Concepto"
        ' Shown in place of DBNull cells.
        column1.NullText = "XXXX"
        column1.Width = 40
        ' Each MappingName must match a dtReporte column name exactly, including the space here
        ' and the accent in "Descripción".
        column1.MappingName = "Clave Concepto"
        column1.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(column1)

        Dim column2 As New System.Windows.Forms.DataGridTextBoxColumn

        column2.HeaderText = "Descripción"
        column2.NullText = "XXXX"
        column2.Width = 120
        column2.MappingName = "Descripción"
        TableStyle1.GridColumnStyles.Add(column2)

        Dim column3 As New System.Windows.Forms.DataGridTextBoxColumn

        column3.HeaderText = "Cap1"
        column3.NullText = "XXXX"
        column3.Width = 35
        column3.MappingName = "Cap1"
        column3.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(column3)

        Dim column4 As New System.Windows.Forms.DataGridTextBoxColumn

        column4.HeaderText = "Cap2"
        column4.NullText = "XXXX"
        column4.Width = 35
        column4.MappingName = "Cap2"
        column4.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(column4)

        Dim column5 As New System.Windows.Forms.DataGridTextBoxColumn

        column5.HeaderText = "Cap3"
        column5.NullText = "XXXX"
        column5.Width = 35
        column5.MappingName = "Cap3"
        column5.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(column5)

        Dim column6 As New System.Windows.Forms.DataGridTextBoxColumn

        column6.HeaderText = "Total"
        column6.NullText = "XXXX"
        column6.Width = 37
        column6.MappingName = "Total"
        column6.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(column6)

        DataGrid1.TableStyles.Add(TableStyle1)

        ' Binding dtReporte lets the grid pick the style whose MappingName matches its TableName.
        DataGrid1.DataSource = dtReporte

    End Sub

    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click

        'Function que sube información a la tabla Conceptos Adicionales (dbTRABNOMI_ACT) ó Control y Respaldo de la Nómina (dtREVERSA_NOM)

        Dim Data As CLS_CapaDeDatos = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            ' The data layer is built from the Config.xml file in the application's startup
            ' folder.
            Data = New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
            Dim dsTR As New DataSet("ds")
            Dim dtTrab As DataTable
            Dim Fila, FilaC As DataRow
            Dim FilasT, FilasF, FilasTF As DataRow()
            Dim Sql As String
            Dim Valores As Object()

            ' One row per distinct employee key; it drives the outer loop and sets the progress
            ' bar's range.
            dtTrab = AgrupaTrabajadores()

            ' SetDataAdapter creates the adapter whose SelectCommand is reused for every later
            ' query, with PreparaComando replacing text and parameters each time.
            Data.SetDataAdapter("select * from dbENC77 where (cve340 = @p0)")
            PreparaComando(Data.DataAdapter.SelectCommand, Data.DataAdapter.SelectCommand.CommandText, CveEmpresa.Trim)

            Data.SetConnection()
            Data.Command.Connection = Data.Connection
            ' The shared write command uses this one open connection for the whole run; it is
            ' closed after the loop or in the Catch.
            Data.Command.Connection.Open()

            pbar.Value = 0
            ' The bar ends when every employee has been processed, since PerformStep runs once per
            ' employee.
            pbar.Maximum = dtTrab.Rows.Count

            ' Deleting before the Fill below matters: dbCONFRONTA is emptied completely, so the
            ' Fill finds nothing and every row becomes an insert.
            If TablaDestino.Trim = "dbCONFRONTA" Then
                Data.Command.CommandText = "DELETE FROM dbCONFRONTA"
                Data.Command.ExecuteNonQuery()
            End If

            ' Same effect for dtREVERSA_NOM, limited to this company and period, which is exactly
            ' what the Fill then reads; so this target always takes the insert branch.
            If TablaDestino.Trim = "dtREVERSA_NOM" Then
                PreparaComando(Data.Command, "DELETE FROM dtREVERSA_NOM " & _
                "WHERE (clave_empresa = @p0) and (clave_periodo = @p1)", CveEmpresa.Trim, Periodo.Trim)
                Data.Command.ExecuteNonQuery()
            End If

            ' The table name is concatenated, while company and period are bound as @p0 and @p1.
            PreparaComando(Data.DataAdapter.SelectCommand, "SELECT CLAVE_PERIODO, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, clave_empresa" & _
            " FROM " & TablaDestino.Trim & " WHERE (clave_empresa = @p0) and (clave_periodo = @p1)", CveEmpresa.Trim, Periodo.Trim)

            Data.DataAdapter.Fill(dtTrabNomi)

            _descripcion = "MIGRACION PERCDEDUC ** INICIO **  Archivo : " & ArchivoXLS.Trim
            CreaBitacora()

            ' Outer loop over employees; inner loop over that employee's concepts in dtConceptos.
            For Each Fila In dtTrab.Rows

                dsTR.Clear()

                PreparaComando(Data.DataAdapter.SelectCommand, "select D.num124 from dbENC77 E inner join dbDET77 D on E.NUM_DOC = D.NUM_DOC" & _
                      " WHERE (E.cve107 = @p0) and (D.cve232 = @p1) and (E.cve340 = @p2)", Fila.Item("Clave"), Periodo, CveEmpresa.Trim)
                Data.DataAdapter.Fill(dsTR, "Num")

                If Not ForzaTrab Then
                End If

                ' Called with no values, so PreparaComando leaves the command with no parameters.
                PreparaComando(Data.DataAdapter.SelectCommand, "SELECT cve93 AS CLAVE_CONCEPTO FROM dbENC49" & _
                " WHERE (cve97 = 'B')")
                Data.DataAdapter.Fill(dtConFijos)

                ' Picks every concept row of the current employee by matching ClaveEmpleado to the
                ' grouped key.
                FilasT = dtConceptos.Select("ClaveEmpleado = '" & Fila.Item("Clave") & "'")

                For Each FilaC In FilasT

                    ' Example: Subir 0 gives "NO"; Subir 1 with Total 5 gives ""; Subir 1 with
                    ' Total 0 gives "NO".
                    _Capturado = IIf(Subir = 0, "NO", "")

                    If Subir = 1 Then
                        If FilaC.Item("Total") = 0 Then
                            _Capturado = "NO"
                        End If
                    End If

                    ' Looks for an existing destination row with the same employee, concept,
                    ' company and period.
                    FilasF = dtTrabNomi.Select("CLAVE_TRABAJADOR = '" & Fila.Item("Clave") & _
                    "' AND CLAVE_CONCEPTO = '" & FilaC.Item("ClaveConcepto") & "' AND clave_empresa = '" & CveEmpresa.Trim & _
                    "' and clave_periodo = '" & Periodo.Trim & "'")

                    'Si encuentra el registro lo actualiza de lo contrario lo inserta

                    If FilasF.Length > 0 Then

                        ' An update also forces capturado to 1 and resets estatus, saldo and
                        ' id_prestamo; the order of Valores must match @p0 to @p8.
                        Sql = "UPDATE " & TablaDestino.Trim & " SET calculado = @p0, cap1 = @p1, cap2 = @p2, cap3 = @p3, total = @p4, capturado = 1, estatus = '', saldo = 0, id_prestamo = 0 WHERE CLAVE_TRABAJADOR = @p5" & _
                        " AND CLAVE_CONCEPTO = @p6 AND clave_empresa = @p7" & _
                        " and clave_periodo = @p8"
                        Valores = New Object() {_Capturado, FilaC.Item("Cap1"), FilaC.Item("Cap2"), FilaC.Item("Cap3"), FilaC.Item("Total"), _
                            Fila.Item("Clave").trim, FilaC.Item("ClaveConcepto").trim, CveEmpresa.Trim, Periodo.Trim}

                        _descripcion = "MIGRACION PERCDEDUC, Operacion: ACTUALIZAR "

                    Else

                        ' The dtREVERSA_NOM insert has no calculado column, so its Valores stop at
                        ' @p7; other targets get _Capturado as @p8.
                        If TablaDestino.Trim = "dtREVERSA_NOM" Then
                            Sql = "INSERT INTO " & TablaDestino.Trim & " (CLAVE_PERIODO, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, " & _
                            "cap1, cap2, cap3, total, capturado, estatus, saldo, id_prestamo, clave_empresa, exento) " & _
                            "VALUES (@p0, @p1, @p2, " & _
                            "@p3, @p4, @p5, @p6, 1, '', 0, 0, " & _
                            "@p7,0)"
                            Valores = New Object() {Periodo.Trim, Fila.Item("Clave").trim, FilaC.Item("ClaveConcepto").trim, _
                                FilaC.Item("Cap1"), FilaC.Item("Cap2"), FilaC.Item("Cap3"), FilaC.Item("Total"), CveEmpresa.Trim}
                        Else
                            Sql = "INSERT INTO " & TablaDestino.Trim & " (CLAVE_PERIODO, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, " & _
                            "cap1, cap2, cap3, total, capturado, estatus, saldo, id_prestamo, clave_empresa, calculado, exento) " & _
                            "VALUES (@p0, @p1, @p2, " & _
                            "@p3, @p4, @p5, @p6, 1, '', 0, 0, " & _
                            "@p7,@p8,0)"
                            Valores = New Object() {Periodo.Trim, Fila.Item("Clave").trim, FilaC.Item("ClaveConcepto").trim, _
                                FilaC.Item("Cap1"), FilaC.Item("Cap2"), FilaC.Item("Cap3"), FilaC.Item("Total"), CveEmpresa.Trim, _Capturado}

                        End If

                        _descripcion = "MIGRACION PERCDEDUC, Operacion: INSERTAR "
                    End If

                    ' PreparaComando clears the previous parameters, so the same command object
                    ' serves every statement.
                    PreparaComando(Data.Command, Sql, Valores)
                    Data.Command.ExecuteNonQuery()

                    ' The extra call runs only after the row is written, and only for Subir 1 with
                    ' dbTRABNOMI_ACT as the target.
                    If Subir = 1 Then
                        If (TablaDestino = "dbTRABNOMI_ACT") Then
                            CLS_PERIODO.percdeduc_creadt(CveEmpresa.Trim, Periodo.Trim, Fila.Item("Clave").trim, FilaC.Item("ClaveConcepto").trim)
                        End If
                    End If

                    ' The log text is completed after ExecuteNonQuery, so a failed write jumps to
                    ' the Catch and leaves no log entry for that row.
                    _descripcion &= ", Tabla : " & TablaDestino.Trim
                    _descripcion &= ", Empresa : " & CveEmpresa.Trim
                    _descripcion &= ", Trabajador : " & Fila.Item("Clave").Trim
                    _descripcion &= ", Periodo : " & Periodo.Trim
                    _descripcion &= ", Concepto : " & FilaC.Item("ClaveConcepto").Trim
                    _descripcion &= ", CAP1 : " & FilaC.Item("Cap1")
                    _descripcion &= ", CAP2 : " & FilaC.Item("Cap2")
                    _descripcion &= ", CAP3 : " & FilaC.Item("Cap3")
                    _descripcion &= ", TOTAL : " & FilaC.Item("Total")
                    CreaBitacora()

                    'Si es concepto fijo, actualizarlo en el catalogo de conceptos fijos

                    FilasTF = dtConFijos.Select("CLAVE_CONCEPTO = '" & FilaC.Item("ClaveConcepto") & "'")

                    ' Only concepts in the fixed list get the extra dbNOMCAPTURAS write.
                    If FilasTF.Length > 0 Then

                        PreparaComando(Data.DataAdapter.SelectCommand, "SELECT * FROM dbNOMCAPTURAS" & _
                        " WHERE (CLAVE_EMPRESA = @p0) AND (CLAVE_CONCEPTO = @p1)", _
                        CveEmpresa.Trim, FilaC.Item("ClaveConcepto").trim)

                        Data.DataAdapter.Fill(dtTrabConFijos)

                        ' Narrows the fixed-concept rows to this company, employee and concept
                        ' before choosing update or insert.
                        FilasTF = dtTrabConFijos.Select("CLAVE_EMPRESA = '" & CveEmpresa.Trim & "' AND CLAVE_TRABAJADOR = '" & Fila.Item("Clave").trim & _
                        "' AND " & " CLAVE_CONCEPTO = '" & FilaC.Item("ClaveConcepto") & "'")


                        If FilasTF.Length > 0 Then
                            _descripcion = "MIGRACION PERCDEDUC, Conceptos Fijos: ACTUALIZA "

                            ' Only CAP1 to CAP3 are kept in dbNOMCAPTURAS; Total is not written
                            ' there.
                            Sql = "UPDATE dbNOMCAPTURAS SET CAP1 = @p0, CAP2 = @p1, CAP3 = @p2 WHERE (CLAVE_EMPRESA = @p3) AND (CLAVE_TRABAJADOR = @p4) AND (CLAVE_CONCEPTO = @p5)"
                            Valores = New Object() {FilaC.Item("Cap1"), FilaC.Item("Cap2"), FilaC.Item("Cap3"), _
                                CveEmpresa.Trim, Fila.Item("Clave").trim, FilaC.Item("ClaveConcepto").trim}

                        Else
                            _descripcion = "MIGRACION PERCDEDUC, Conceptos Fijos: INSERTAR "


                            Sql = "INSERT INTO dbNOMCAPTURAS (CLAVE_EMPRESA, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, cap1, cap2, cap3) VALUES (" & _
                                "@p0, @p1, @p2, @p3, @p4, @p5)"
                            Valores = New Object() {CveEmpresa.Trim, Fila.Item("Clave").trim, FilaC.Item("ClaveConcepto").trim, _
                                FilaC.Item("Cap1"), FilaC.Item("Cap2"), FilaC.Item("Cap3")}

                        End If

                        PreparaComando(Data.Command, Sql, Valores)
                        Data.Command.ExecuteNonQuery()

                        _descripcion &= ", Empresa : " & CveEmpresa.Trim
                        _descripcion &= ", Trabajador : " & Fila.Item("Clave").Trim
                        _descripcion &= ", Concepto : " & FilaC.Item("ClaveConcepto").Trim
                        _descripcion &= ", CAP1 : " & FilaC.Item("Cap1")
                        _descripcion &= ", CAP2 : " & FilaC.Item("Cap2")
                        _descripcion &= ", CAP3 : " & FilaC.Item("Cap3")
                        ' A second log entry per row, separate from the one for the destination
                        ' table.
                        CreaBitacora()

                    End If

                Next

                ' Advanced after all of the employee's concepts, not per concept.
                pbar.PerformStep()


            Next

            ' On success the connection closes here; on failure the Catch closes it.
            Data.Command.Connection.Close()

            _descripcion = "MIGRACION PERCDEDUC ** TERMINO **"
            CreaBitacora()

            MessageBox.Show("Exportación Finalizada", "Aviso", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk)
            ' The form closes only after a full run. On an error it stays open, so the user can
            ' read the message and try again.
            ' Close y no Dispose: en Mono, desechar la forma dentro de su ShowDialog deja deshabilitada la que la abrió.
            Me.Close()

        Catch ex As Exception
            ' Nothing here undoes the writes that ran before the error, so a retry finds those
            ' rows and updates them instead of inserting.
            MessageBox.Show("Error función btnexportar_Click: " & ex.Message, "Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Hand)
            If Data IsNot Nothing AndAlso Data.Connection IsNot Nothing Then
                Data.Connection.Close()
            End If
        End Try

        ' Runs after both paths, so the wait cursor is reset even when the export fails.
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns the distinct ClaveEmpleado values in first-seen order; for example, keys A, B, A
    ''' give a table with A and B.
    ''' </summary>
    Private Function AgrupaTrabajadores() As DataTable

        Dim dt As New DataTable
        dt.Columns.Add("Clave", GetType(String))

        Dim Fila, FilaNew As DataRow
        Dim FilasT As DataRow()

        For Each Fila In dtConceptos.Rows

            ' Looks up the key in the rows added so far, so a repeated key adds no new row.
            FilasT = dt.Select("Clave = '" & Fila.Item("ClaveEmpleado") & "'")

            If FilasT.Length = 0 Then

                FilaNew = dt.NewRow
                FilaNew.Item("Clave") = Fila.Item("ClaveEmpleado")
                dt.Rows.Add(FilaNew)

            End If
        Next

        Return dt

    End Function

    Private Sub PreparaComando(ByVal cmd As IDbCommand, ByVal texto As String, ByVal ParamArray valores() As Object)
        cmd.CommandText = texto
        cmd.Parameters.Clear()
        For i As Integer = 0 To valores.Length - 1
            cmd.Parameters.Add(New SqlParameter("@p" & i, valores(i)))
        Next
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()

    End Sub

    'Rutina encargada de crear la bitácora de los movimientos
    Private Sub CreaBitacora()

        Try
            Dim myParametros As New CLS_PARAMETROS

            ' Mid is 1-based: a 2500-character text keeps characters 1 to 2000 before it is
            ' stored.
            _descripcion = Mid(_descripcion, 1, 2000)

            With myParametros
                ' Date and time are stored separately, with the time as 24-hour HH:mm:ss text.
                .Bita_Fecha = Now.Date
                .Bita_Hora = Format(Date.Now, "HH:mm:ss")
                ' Requires MOD_GLOBAL.gUSUARIO to be set; otherwise the error is caught below.
                .Bita_Usuario = MOD_GLOBAL.gUSUARIO.Login.Trim
                .Bita_Ejecuta = Application.ExecutablePath + "   forma : " + Me.Name
                .Bita_Descripcion = _descripcion
                .Bita_NombrePc = Environ("COMPUTERNAME")
                .InsertBitacoraUsuarios()
            End With

        Catch ex As Exception
            ' A logging failure only shows a message; it does not stop the export loop that called
            ' it.
            MessageBox.Show("CreaBitacora : " & ex.Message)

        End Try

    End Sub

#End Region

End Class
