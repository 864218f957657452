' Loads a chosen catalog workbook into a grid and offers an export step. Picking an entry in
' cmbCatalogo sets the workbook path and key column, and enables the buttons only if the file
' exists. btnAceptar then reads sheet Hoja1 over OLE DB into the shared table dt and binds it to
' DataGrid1. btnexportar checks the dtE row count and the inactivos counter, asking for
' confirmation before calling Exportar. Exportar groups dt by concept key and sums its amount
' columns.
Imports System
Imports System.Data
Imports MigracionPerDeduc.com.evrera.pl.Clases

Public Class MIG100010
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Rows read from the workbook. The grid binds to this table, and its name is what TableStyle1
    ''' maps to.
    ''' </summary>
    Dim dt As DataTable = New DataTable("Resultado")
    ''' <summary>
    ''' Export asks for confirmation whenever this table has any rows, and that check comes before
    ''' the inactivos check.
    ''' </summary>
    Dim dtE As DataTable = New DataTable("ResultadoE")
    Dim TableStyle1 As New DataGridTableStyle
    Dim inactivos As Integer = 0

    ''' <summary>
    ''' Set by cmbCatalogo_SelectedIndexChanged and copied into txtarchivo, which btnAceptar
    ''' actually reads.
    ''' </summary>
    Dim path As String
    ''' <summary>
    ''' Column used in the load query's IS NOT NULL filter, so rows with an empty key are skipped.
    ''' </summary>
    Dim campollave As String

    Private Sub MIG100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting the index raises SelectedIndexChanged, which fills path, campollave and
        ' txtarchivo before the user acts.
        cmbCatalogo.SelectedIndex = 0

        dt.Columns.Add("clave", GetType(System.String))
        dt.Columns.Add("descripcion", GetType(System.String))
        dt.Columns.Add("cuenta", GetType(System.String))

        ' The style applies only to a bound table whose TableName equals this mapping name,
        ' "Resultado".
        TableStyle1.MappingName = dt.TableName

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

        Dim columnCliTextCol As New DataGridTextBoxColumn()
        columnCliTextCol.HeaderText = "Clave"
        columnCliTextCol.NullText = "XXXX"
        columnCliTextCol.Width = 50
        ' Column styles bind by column name, so this mapping name decides which field the Clave
        ' column shows.
        columnCliTextCol.MappingName = "ClaveEmpleado"
        TableStyle1.GridColumnStyles.Add(columnCliTextCol)

        Dim columndesTextCol As New DataGridTextBoxColumn()
        columndesTextCol.HeaderText = "Descripcion"
        columndesTextCol.NullText = "XXXX"
        columndesTextCol.Width = 180
        columndesTextCol.MappingName = "descripcion"
        TableStyle1.GridColumnStyles.Add(columndesTextCol)

        Dim columncuenTextCol As New DataGridTextBoxColumn()
        columncuenTextCol.HeaderText = "Cuenta"
        columncuenTextCol.NullText = "XXXX"
        columncuenTextCol.Width = 40
        columncuenTextCol.MappingName = "cuenta"
        columncuenTextCol.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(columncuenTextCol)

        Dim co As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
        Dim ua As String
    End Sub

    ''' <summary>
    ''' Builds a grouped summary in two passes. First it collects each distinct ClaveConcepto into
    ''' dte, then it sums the amount columns per key into dte2.
    ''' </summary>
    Private Sub Exportar()
        Dim dte As New DataTable
        dte.Columns.Add("ClaveConcepto", GetType(System.String))
        dte.Columns.Add("Descripción", GetType(System.String))

        Dim drfila As DataRow, drfila2 As DataRow

        For Each drfila In dt.Rows
            ' A row is added only when no earlier row has the same key, so dte ends up with one
            ' row per concept.
            Dim drtmp() As DataRow = dte.Select("ClaveConcepto = '" & drfila("ClaveConcepto") & "'")
            If drtmp.Length = 0 Then
                drfila2 = dte.NewRow
                drfila2("ClaveConcepto") = drfila("ClaveConcepto")
                drfila2("Descripción") = drfila("Descripción")
                dte.Rows.Add(drfila2)
            End If
        Next

        Dim dte2 As New DataTable
        dte2.Columns.Add("Clave Concepto", GetType(System.String))
        dte2.Columns.Add("Descripción", GetType(System.String))
        dte2.Columns.Add("Cap1", GetType(System.Double))
        dte2.Columns.Add("Cap2", GetType(System.Double))
        dte2.Columns.Add("Cap3", GetType(System.Double))
        dte2.Columns.Add("Total", GetType(System.Double))

        Dim cap As Object

        For Each drfila In dte.Rows
            drfila2 = dte2.NewRow
            ' Compute sums the column over the rows matching the filter. For example, two rows
            ' with key A and Cap1 values 5 and 3 give Cap1 = 8.
            cap = dt.Compute("SUM(Cap1)", "ClaveConcepto = '" & drfila("ClaveConcepto") & "'")
            drfila2("Cap1") = cap

            cap = dt.Compute("SUM(Cap2)", "ClaveConcepto = '" & drfila("ClaveConcepto") & "'")
            drfila2("Cap2") = cap

            cap = dt.Compute("SUM(Cap3)", "ClaveConcepto = '" & drfila("ClaveConcepto") & "'")
            drfila2("Cap3") = cap

            cap = dt.Compute("SUM(Total)", "ClaveConcepto = '" & drfila("ClaveConcepto") & "'")
            drfila2("Total") = cap

            drfila2("Clave Concepto") = drfila("ClaveConcepto")
            drfila2("Descripción") = drfila("Descripción")
            dte2.Rows.Add(drfila2)
        Next

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' An empty path means no workbook is selected, so nothing is loaded.
        If txtarchivo.Text = "" Then
            Exit Sub
        End If
        Try
            lblcargando.Visible = True
            ' Lets the label repaint before the blocking read starts.
            Application.DoEvents()
            ' Rows are cleared on every load, so loading again replaces the rows rather than
            ' adding to them.
            dt.Clear()

            Dim co As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")

            ' The ACE OLE DB provider reads the workbook as a database. Each sheet is a table
            ' named with a trailing $.
            Dim cn As New Data.OleDb.OleDbConnection("provider=Microsoft.ACE.OLEDB.12.0; data source=" & txtarchivo.Text & "; Extended Properties=Excel 8.0;")
            Dim da As New Data.OleDb.OleDbDataAdapter("select * from [Hoja1$] WHERE " & campollave & " is not NULL", cn)
            Dim ds As New DataSet
            da.Fill(ds, "Excel")
            cn.Close()

            pbar.Value = 0
            ' One PerformStep per copied row, so the bar reaches its maximum when the copy ends.
            pbar.Maximum = ds.Tables.Item("Excel").Rows.Count

            Dim drfilas As DataRow
            Dim drfila As DataRow
            For Each drfilas In ds.Tables.Item("Excel").Rows
                drfila = dt.NewRow

                ' Workbook columns are taken by position: first is key, second description, third
                ' account. Their header names are ignored.
                drfila("clave") = drfilas.Item(0)
                ' DataTable column lookup falls back to a case-insensitive match, so "Descripcion"
                ' finds the "descripcion" column.
                drfila("Descripcion") = drfilas.Item(1)
                drfila("Cuenta") = drfilas.Item(2)

                dt.Rows.Add(drfila)

                pbar.PerformStep()
            Next

            lblcargando.Visible = False
            DataGrid1.DataSource = dt
            pbar.Value = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click
        Try
        ' Only one prompt is ever shown. Errors win over inactive workers, and with neither,
        ' export runs without asking.
        If dtE.Rows.Count > 0 Then
            If MessageBox.Show("Existen errores en la captura ¿Desea continuar?", "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                Exportar()
            End If
        ElseIf inactivos > 0 Then
            If MessageBox.Show("Existen Trabajadores inactivos o que no estan dados de alta ¿Desea continuar?", "Eliga una opcion para continuar", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                Exportar()
            End If
        Else
            Exportar()
        End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes its window.
        MyBase.Dispose()
    End Sub

#End Region

    Private Sub cmbCatalogo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCatalogo.SelectedIndexChanged
        ' Each index picks a workbook in the exportar folder under the startup directory. Every
        ' case uses "clave" as the key. An index outside 0–5 keeps the previous path.
        Select Case cmbCatalogo.SelectedIndex
            Case 0
                path = Application.StartupPath & "\exportar\cat_empresa.xls"
                campollave = "clave"
            Case 1
                path = Application.StartupPath & "\exportar\cat_regpat.xls"
                campollave = "clave"
            Case 2
                path = Application.StartupPath & "\exportar\cat_sucursal.xls"
                campollave = "clave"
            Case 3
                path = Application.StartupPath & "\exportar\cat_cencos.xls"
                campollave = "clave"
            Case 4
                path = Application.StartupPath & "\exportar\cat_deptos.xls"
                campollave = "clave"
            Case 5
                path = Application.StartupPath & "\exportar\cat_puestos.xls"
                campollave = "clave"
        End Select
        txtarchivo.Text = path

        ' Dir returns an empty string for a missing file, and VB treats an empty string as equal
        ' to Nothing. So both buttons are enabled only when the file exists.
        If Dir(path) <> Nothing Then
            btnAceptar.Enabled = True
            btnexportar.Enabled = True
        Else
            MessageBox.Show("El archivo " & path & " no existe")
            btnAceptar.Enabled = False
            btnexportar.Enabled = False
        End If
    End Sub

End Class
