' Reads absence records from the first worksheet of an Excel .xls file into an in-memory table,
' shows them in a grid, and then passes each row to a catalog object for import. The user picks a
' file, and Accept rebuilds the shared table's columns and grid column styles for the with-company
' or without-company layout, sets the key column that skips blank rows, and reads the sheet.
' Export is enabled only after a successful load. It walks that same table and takes company mode
' from the table's columns, not from the checkbox. The calls must run in order: pick a file,
' Accept, then Export.
Imports System.Data.OleDb
Imports LORVAVEX.CLS_CapaDeDatos

Namespace ESPIRIT.REPRH
Public Class NR710010

    ''' <summary>
    ''' Shared by the column builders, the loader and the exporter; its schema is rebuilt on every
    ''' Accept, so its columns always match the mode chosen at that time.
    ''' </summary>
    Dim dt As New DataTable("Resultado")
    Dim TableStyle1 As New DataGridTableStyle
    Dim path As String
    ''' <summary>
    ''' Header name in the sheet used in the WHERE clause; it is set before each load so rows with
    ''' an empty key cell are skipped.
    ''' </summary>
    Dim campollave As String


    Private Sub NR710010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Export stays off until a load succeeds, so an empty or unloaded table cannot be sent.
        btnexportar.Enabled = False
        ' Matches the style to the table by its name "Resultado", so the style's column mappings
        ' apply to dt.
        TableStyle1.MappingName = dt.TableName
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
    End Sub


    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click


        ' The layout must be built before loading, because the loader writes into columns by name
        ' and fails if they do not exist.
        If chkOmiteEmpresa.Checked Then
            RegistroAusentismosSinEmpresa()
        Else
            RegistroAusentismos()
        End If

        ' The sheet headers here ("cveempresa", "clave_trabajador") are separate from the dt
        ' column names. For example, with the box unchecked, rows whose cveempresa cell is empty
        ' are dropped by the query.
        campollave = IIf(chkOmiteEmpresa.Checked, "clave_trabajador", "cveempresa")

        'Call carga de los dato
        Cargar_RegistroAusentismos()
    End Sub


    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click


        Label3.Visible = False
        'Call Exportar a la Base de Datos
        Exportar_RegistroAusentismos()

    End Sub
    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Four-column layout with company key. Clearing rows and then columns lets a later Accept
    ''' switch layouts without old columns remaining.
    ''' </summary>
    Private Sub RegistroAusentismos()

        'BORRA EL DATATABLE
        dt.Clear()
        dt.Columns.Clear()

        'DEFINICION DE COLUMNAS PARA EL DT
        dt.Columns.Add("clave_empresa", GetType(System.String))
        dt.Columns.Add("clave_trabajador", GetType(System.String))
        dt.Columns.Add("ausentismo", GetType(System.String))
        dt.Columns.Add("fecha", GetType(System.DateTime))

        'ESPECIFICACIONES DEL TABLESTYLE PARA PRESENTAR EN EL GRID
        TableStyle1.GridColumnStyles.Clear()

        ' Each grid column's MappingName must equal a dt column name, or that column style has
        ' nothing to bind to.
        Dim ColId As New DataGridTextBoxColumn
        With ColId
            .HeaderText = "clave_empresa"
            .NullText = ""
            .Width = 50
            .MappingName = "clave_empresa"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(ColId)

        Dim Colnomnbre As New DataGridTextBoxColumn
        With Colnomnbre
            .HeaderText = "clave_trabajador"
            .NullText = ""
            .Width = 50
            .MappingName = "clave_trabajador"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Colnomnbre)

        Dim ColAusentismo As New DataGridTextBoxColumn
        With ColAusentismo
            .HeaderText = "ausentismo"
            .NullText = ""
            .Width = 50
            .MappingName = "ausentismo"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(ColAusentismo)

        Dim ColFecha As New DataGridTextBoxColumn
        With ColFecha
            .HeaderText = "fecha"
            .NullText = ""
            .Width = 50
            .MappingName = "fecha"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(ColFecha)
    End Sub

    ''' <summary>
    ''' Same as the company layout, but without clave_empresa, so the exporter later detects
    ''' no-company mode from the missing column.
    ''' </summary>
    Private Sub RegistroAusentismosSinEmpresa()

        'BORRA EL DATATABLE
        dt.Clear()
        dt.Columns.Clear()

        'DEFINICION DE COLUMNAS PARA EL DT
        dt.Columns.Add("clave_trabajador", GetType(System.String))
        dt.Columns.Add("ausentismo", GetType(System.String))
        dt.Columns.Add("fecha", GetType(System.DateTime))

        'ESPECIFICACIONES DEL TABLESTYLE PARA PRESENTAR EN EL GRID
        TableStyle1.GridColumnStyles.Clear()

        Dim Colnomnbre As New DataGridTextBoxColumn
        With Colnomnbre
            .HeaderText = "clave_trabajador"
            .NullText = ""
            .Width = 50
            .MappingName = "clave_trabajador"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(Colnomnbre)

        Dim ColAusentismo As New DataGridTextBoxColumn
        With ColAusentismo
            .HeaderText = "ausentismo"
            .NullText = ""
            .Width = 50
            .MappingName = "ausentismo"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(ColAusentismo)

        Dim ColFecha As New DataGridTextBoxColumn
        With ColFecha
            .HeaderText = "fecha"
            .NullText = ""
            .Width = 50
            .MappingName = "fecha"
            .Alignment = HorizontalAlignment.Left
        End With
        TableStyle1.GridColumnStyles.Add(ColFecha)
    End Sub

    Private Sub Cargar_RegistroAusentismos()
        Dim dw As DataRow

        ' An empty path, for example after the file dialog is cancelled, ends the load quietly
        ' with no message.
        If txtarchivo.Text = "" Then Exit Sub
        'Se verifica que el archivo exista
        If Dir(txtarchivo.Text.Trim) <> Nothing Then
            btnAceptar.Enabled = True
            btnexportar.Enabled = True
        Else
            MessageBox.Show("El archivo " & txtarchivo.Text & " no existe")
            btnAceptar.Enabled = False
            btnexportar.Enabled = False
            Exit Sub
        End If

        Try

            lblcargando.Visible = True
            ' Lets the "loading" label paint before the blocking read starts.
            Application.DoEvents()

            dt.Clear()

            Dim dts As DataSet
            Dim odataadapt As OleDbDataAdapter
            Dim oleCnn As OleDbConnection
            Dim objMultyCapas As CLS_CapaDeDatos
            objMultyCapas = New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")

            ' ACE provider with "Excel 8.0" extended properties reads the .xls format the file
            ' dialog restricts to. The first row is read as headers, which is why the WHERE clause
            ' can name a column.
            oleCnn = New OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0; data source=" & txtarchivo.Text & "; Extended Properties=Excel 8.0;")

            'Leemos de la hoja 1 
            odataadapt = New OleDbDataAdapter("select * from [Hoja1$] WHERE " & campollave & " is not NULL", oleCnn)

            dts = New DataSet()
            ' Fill opens the connection itself when it is closed, so no explicit Open is needed.
            odataadapt.Fill(dts, "Excel")
            oleCnn.Close()
            pbar.Value = 0
            ' One progress step per sheet row. For example, 120 rows give Maximum 120, and the bar
            ' fills after 120 PerformStep calls if Step is 1.
            pbar.Maximum = dts.Tables("Excel").Rows.Count

            If chkOmiteEmpresa.Checked Then

                For Each dw In dts.Tables("Excel").Rows

                    Dim dwt As DataRow

                    dwt = dt.NewRow

                    ' Cells are taken by position, not header. Even in no-company mode, column 0
                    ' is expected to hold the company and is skipped, so the sheet order must be
                    ' company, worker, absence, date.
                    dwt("clave_trabajador") = dw(1)
                    dwt("ausentismo") = dw(2)
                    ' The target column is DateTime, so a cell that cannot convert throws here.
                    ' The error is shown by the catch, and rows copied before it are removed
                    ' from the table.
                    dwt("fecha") = dw(3)

                    dt.Rows.Add(dwt)
                    pbar.PerformStep()
                Next
            Else
                For Each dw In dts.Tables("Excel").Rows

                    Dim dwt As DataRow

                    dwt = dt.NewRow
                    dwt("clave_empresa") = dw(0)
                    dwt("clave_trabajador") = dw(1)
                    dwt("ausentismo") = dw(2)
                    dwt("fecha") = dw(3)

                    dt.Rows.Add(dwt)
                    pbar.PerformStep()
                Next
            End If


            lblcargando.Visible = False
            ' Binding happens only after every row was copied, so the grid never shows a
            ' half-loaded table.
            DataGrid1.DataSource = dt
            pbar.Value = 0

            btnexportar.Enabled = True



        Catch ex As Exception
            ' On failure the grid is not rebound, the partly filled table is emptied and the import
            ' button is disabled.
            dt.Clear()
            btnexportar.Enabled = False
            MessageBox.Show("Cargar_RegistroAusentismos: " & ex.Message)
        End Try
    End Sub


    Private Sub Exportar_RegistroAusentismos()

        Dim dwCab As DataRow
        Dim dwDetalle() As DataRow
        Dim Dwdet As DataRow

        'instanaciamos la clase de catalogos
        Dim objCatalogo As New CLS_CATALOGOS

        Try

            'recorremos todos y exportamos
            Dim conEmpresa As Boolean = dt.Columns.Contains("clave_empresa")
            For Each dwCab In dt.Rows

                With objCatalogo
                    If Not conEmpresa Then
                        ' In no-company mode an empty company key is sent, and Omite_Empresa below
                        ' is "SI".
                        .CveEmpresa = ""
                    Else
                        .CveEmpresa = dwCab("clave_empresa")
                    End If

                    .CveTrab = dwCab("clave_trabajador")
                    .CveAusentismo = dwCab("ausentismo")
                    .fecha_inicio = dwCab("fecha")
                    .Operacion = "C"
                    .Omite_Empresa = IIf(conEmpresa, "NO", "SI")
                    ' Rows are sent one at a time. An exception stops the loop, rows already sent
                    ' stay imported, and Export stays enabled.
                    .ImportaRegistroAusentismos()

                End With
            Next

            ' Disabled only after every row went through, which blocks sending the same table
            ' twice until a new load.
            btnexportar.Enabled = False

            MessageBox.Show("Importacion Terminada")
        Catch ex As Exception
            MessageBox.Show("Exportar_RegistroAusentismos: " & ex.Message)
        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        OpenFileDialog1.FileName = ""
        ' Only .xls files are offered, matching the Excel 8.0 setting used when the sheet is read.
        OpenFileDialog1.Filter = "Excel Files (*.xls)|*.xls"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtarchivo.Text = OpenFileDialog1.FileName
        Else
            ' Cancelling clears the path so a later Accept exits early instead of reading an old
            ' file.
            txtarchivo.Text = ""
        End If
    End Sub

    Private _linea As Integer
End Class
End Namespace
