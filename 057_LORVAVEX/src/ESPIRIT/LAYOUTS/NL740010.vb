' Lets the user pick a company from the catalog allowed for the logged-in user, then a payroll
' type, a fiscal year and a set of periods. For each checked period it writes the table returned
' by CLS_PERIODO.GetPercDeduc into an Excel workbook under the application folder. Company,
' payroll, year and period lists form a cascade: each selection change reloads the lists below it.
' FiltroEmpresa and the lContinua flag are shared across the handlers. Excel is driven by
' late-bound COM automation.
Imports LORVAVEX.ESPIRIT.CLS_PERIODO

Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.LAYOUTS
Public Class NL740010


    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow


    ''' <summary>
    ''' Current state of the select-all toggle. seleccionarTodo flips it and returns the new state,
    ''' and callers must store that value back here, or the button caption and the checks fall out
    ''' of step.
    ''' </summary>
    Dim lSeleccionado As Boolean = False
    ''' <summary>
    ''' Stays False until Load has bound the first company. While it is False, the
    ''' SelectedIndexChanged handlers ignore the events raised by the initial binding, and Load runs
    ''' the cascade itself.
    ''' </summary>
    Dim lContinua As Boolean = False


    Dim dtCOMPANIAS As DataTable
    Dim dtPERIODOS As DataTable
    Dim dtTIPONOMINA As DataTable
    Dim dtEJERCICIOS As DataTable
    Dim dtDETNOMINA As DataTable

    'Fltros de la consulta
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' FiltroEmpresa is the company key that Generar passes to every export, so it must match the
    ''' company combo before a query runs. FiltroEjercicio is only recorded, because the period
    ''' query reads the year combo text directly.
    ''' </summary>
    Dim FiltroNomina As String
    Dim FiltroEjercicio As String

    ''' <summary>
    ''' Binds the company combo, selects its first entry and runs the cascade by hand, because the
    ''' handlers are still gated. Only after that does lContinua open them.
    ''' </summary>
    Private Sub NL740010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Copyright As String = My.Application.Info.Copyright.ToString.Trim
        Dim Version As String = "19.10.18.1036"

        sbpMensaje.Text = Version.Trim

        btnConsulta.Enabled = True

        lblSalida.Text = ""

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        cmbEmpresa.DataSource = dtCOMPANIAS
        cmbEmpresa.DisplayMember = "nombre_compania"
        cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
        cmbEmpresa.SelectedIndex = 0

        FiltraPorEmpresa()

        lContinua = True

    End Sub

    ''' <summary>
    ''' Reloads payroll types for the selected company. When any exist, it binds them and then
    ''' refreshes years and periods. Otherwise it drops years and periods so the stale company's
    ''' data cannot be queried.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        Try

            FiltroEmpresa = cmbEmpresa.SelectedValue

            dtTIPONOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)

            If Not dtTIPONOMINA Is Nothing AndAlso dtTIPONOMINA.Rows.Count > 0 Then

                cmbNomina.DataSource = dtTIPONOMINA
                cmbNomina.DisplayMember = "descripcion"
                cmbNomina.ValueMember = "CLAVE_NOMINA"
                cmbNomina.SelectedIndex = 0

                ' Years must load before periods, because FiltraPeriodos reads the year combo that
                ' FiltraEjercicios fills.
                FiltraEjercicios()

                FiltraPeriodos()

            Else

                ' No payroll types: the previous company's years and periods no longer apply.
                dtEJERCICIOS = Nothing
                chklPeriodos.DataSource = Nothing

            End If

            ' The payroll combo follows the payroll-type table; the rest follow the fiscal-year
            ' table loaded by FiltraEjercicios.
            cmbNomina.Enabled = IIf(dtTIPONOMINA IsNot Nothing AndAlso dtTIPONOMINA.Rows.Count > 0, True, False)
            cmbEjercicios.Enabled = IIf(dtEJERCICIOS IsNot Nothing AndAlso dtEJERCICIOS.Rows.Count > 0, True, False)

            btnConsulta.Enabled = IIf(dtEJERCICIOS IsNot Nothing AndAlso dtEJERCICIOS.Rows.Count > 0, True, False)

        Catch ex As Exception

            MessageBox.Show("FiltraPorEmpresa : " & ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Loads the fiscal years for the current company and payroll type. It clears the period list
    ''' in every case, so periods checked under a previous payroll never remain checked.
    ''' </summary>
    Private Sub FiltraEjercicios()

        Try

            FiltroNomina = cmbNomina.SelectedValue

            dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosTipoNomina(FiltroEmpresa, FiltroNomina)

            ' With no years, the combo keeps its previous data source but is disabled, together
            ' with the query button.
            If Not dtEJERCICIOS Is Nothing AndAlso dtEJERCICIOS.Rows.Count > 0 Then

                cmbEjercicios.DataSource = dtEJERCICIOS
                cmbEjercicios.DisplayMember = "EJERCICIO"
                cmbEjercicios.ValueMember = "EJERCICIO"
                cmbEjercicios.SelectedIndex = 0

            End If

            chklPeriodos.DataSource = Nothing

            cmbEjercicios.Enabled = IIf(dtEJERCICIOS IsNot Nothing AndAlso dtEJERCICIOS.Rows.Count > 0, True, False)

            btnConsulta.Enabled = IIf(dtEJERCICIOS IsNot Nothing AndAlso dtEJERCICIOS.Rows.Count > 0, True, False)

        Catch ex As Exception

            MessageBox.Show("FiltraEjercicios : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Loads the periods for payroll, company and year, then checks them all. The year text goes
    ''' through CInt, so empty or non-numeric text throws; the error is caught below and shown, and
    ''' the list is left unchanged.
    ''' </summary>
    Private Sub FiltraPeriodos()

        Try

            FiltroEjercicio = cmbEjercicios.Text

            dtPERIODOS = CLS_CATALOGOS.GetPeriodosTipoNominaByEjercicio(cmbNomina.SelectedValue, FiltroEmpresa.Trim, CInt(cmbEjercicios.Text.Trim))

            If Not dtPERIODOS Is Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then

                chklPeriodos.DataSource = Nothing

                chklPeriodos.DataSource = dtPERIODOS
                chklPeriodos.DisplayMember = "DESCRIPCION"
                chklPeriodos.ValueMember = "CLAVE_PERIODO"

                Label3.Text = "Registros : " & Format(dtPERIODOS.Rows.Count, "#,##0")


                ' Reset to False so the toggle below flips it to True: every freshly loaded period
                ' starts checked, and the button offers to deselect.
                lSeleccionado = False
                lSeleccionado = seleccionarTodo(chklPeriodos, btnSeleccionar, lSeleccionado)

            End If

            ' Both buttons follow the years table, not the periods table.
            btnSeleccionar.Enabled = IIf(dtEJERCICIOS IsNot Nothing AndAlso dtEJERCICIOS.Rows.Count > 0, True, False)
            btnConsulta.Enabled = IIf(dtEJERCICIOS IsNot Nothing AndAlso dtEJERCICIOS.Rows.Count > 0, True, False)

        Catch ex As Exception

            MessageBox.Show("FiltraPeriodos : " & ex.Message)

        End Try


    End Sub

    Private Sub NL740010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode

            ' Enter acts like Tab and moves focus forward to the next control in tab order.
            Case Keys.Return : ProcessTabKey(True)

        End Select

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged

        If lContinua Then FiltraPorEmpresa()

    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then
            FiltraEjercicios()
            FiltraPeriodos()
        End If
    End Sub

    Private Sub btnConsulta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConsulta.Click

        If chklPeriodos.CheckedItems.Count > 0 Then

            Generar()

        Else

            MessageBox.Show("No hay Periodos Seleccionados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the result list with a single column, then produces one file per checked period,
    ''' all for FiltroEmpresa.
    ''' </summary>
    Private Sub Generar()

        Try

            lstGenerar.Clear()
            lstGenerar.Columns.Clear()

            lstGenerar.Columns.Add("Archivo", 280, System.Windows.Forms.HorizontalAlignment.Center)
            lstGenerar.View = System.Windows.Forms.View.Details

            Dim Carpeta As String

            If chklPeriodos.CheckedItems.Count > 0 Then

                Dim a As Integer
                Dim cui As CheckedListBox.CheckedItemCollection
                cui = chklPeriodos.CheckedItems

                For a = 0 To cui.Count - 1

                    ' Selecting each checked item makes SelectedValue return that item's
                    ' CLAVE_PERIODO, which becomes the period key for its file.
                    chklPeriodos.SelectedItem = cui(a)
                    Carpeta = chklPeriodos.SelectedValue.ToString.Trim

                    GeneraArchivo(FiltroEmpresa, Carpeta)


                Next
                MessageBox.Show("Generacion DE PERC-DEDUC Termino.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception

            MessageBox.Show("Generar : " & ex.Message)

        End Try

    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click

        lSeleccionado = seleccionarTodo(chklPeriodos, btnSeleccionar, lSeleccionado)

    End Sub

    Private Sub cmbEjercicios_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEjercicios.SelectedIndexChanged

        If lContinua Then FiltraPeriodos()

    End Sub

    Public Function seleccionarTodo(ByVal clb As CheckedListBox, _
                                    ByVal btn As Button, _
                                    ByVal lseleccion As Boolean) As Boolean


        lseleccion = Not lseleccion

        Dim i As Integer

        For i = 0 To clb.Items.Count - 1
            clb.SetItemChecked(i, lseleccion)
        Next

        If lseleccion Then
            btn.Text = "Deselecionar Todo"
        Else
            btn.Text = "Selecionar Todo"
        End If

        Return lseleccion

    End Function

    ''' <summary>
    ''' Builds the target path from both keys. For example, company "01" and period "0123" give
    ''' dt0123NOMI.xls in StartupPath\PERC_DEDUC_01. It then fetches the data, lists the file and
    ''' exports it when rows exist.
    ''' </summary>
    Private Sub GeneraArchivo(ByVal CveEmpresa As String, _
                             ByVal CvePeriodo As String)

        Try

            Dim Archivo As String = "dt" & CvePeriodo.Trim & "NOMI.xls"
            Dim Carpeta As String = Application.StartupPath.Trim & "\PERC_DEDUC_" & CveEmpresa.Trim

            Dim RutaArchivo As String = Carpeta & "\" & Archivo
            lblSalida.Text = Carpeta

            If Not IO.Directory.Exists(Carpeta) Then
                IO.Directory.CreateDirectory(Carpeta)
            End If

            ' The old file is removed first, so SaveAs writes a new file instead of meeting an
            ' existing one.
            If IO.File.Exists(RutaArchivo) Then
                IO.File.Delete(RutaArchivo)
            End If
            dtDETNOMINA = CLS_PERIODO.GetPercDeduc(CveEmpresa, CvePeriodo)

            Dim Continuar As Boolean

            ' A period with no rows is still listed, with a marker, but no file is written for it.
            If Not dtDETNOMINA Is Nothing AndAlso dtDETNOMINA.Rows.Count > 0 Then

                lstGenerar.Items.Add(Archivo)
                Continuar = True
            Else
                lstGenerar.Items.Add(Archivo & "   *** SIN DATOS ***")
                Continuar = False
            End If

            Label5.Text = "Archivos : " & Format(lstGenerar.Items.Count, "#,##0")

            ' Lets the list and labels repaint before the Excel export blocks the UI thread.
            Application.DoEvents()

            If Continuar Then

                ExportaPercDeducToExcel(dtDETNOMINA, RutaArchivo.Trim)

            End If

        Catch ex As Exception

            MessageBox.Show("GeneraArchivo : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Opens a hidden Excel instance with one sheet. Row 1 gets the column names and each DataRow
    ''' fills the next row. The workbook is then saved to the given path and Excel is shut down.
    ''' </summary>
    Public Sub ExportaPercDeducToExcel(ByVal Datos As DataTable, _
                                       ByVal archivo As String)


        Dim fila, columna, i, fin As Integer
        Dim javanet(500) As String
        Dim col_excel(500) As String
        Dim valor, inicio, paso As Integer
        Dim formato As Long
        Dim linea As DataRow
        Dim datcol As DataColumn
        Dim miApp As Object = Nothing

        Try

            fila = 1
            columna = 0
            inicio = 0

            miApp = CreateObject("Excel.Application")
            With miApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                formato = -4143

                For columna = 0 To Datos.Columns.Count - 1
                    ' Excel cells are 1-based, hence columna + 1.
                    .Cells(fila, columna + 1).Value = Datos.Columns(columna).ColumnName
                Next

                fila += 1
                For Each linea In Datos.Rows
                    For columna = 0 To Datos.Columns.Count - 1
                        ' A leading apostrophe makes Excel keep the first two columns as text, so
                        ' a key such as "00123" is stored as "00123" and not as 123.
                        If columna = 0 Or columna = 1 Then
                            .Cells(fila, columna + 1).Value = "'" & linea(Datos.Columns(columna).ColumnName)
                        Else
                            .Cells(fila, columna + 1).Value = linea(Datos.Columns(columna).ColumnName)
                        End If
                    Next
                    fila += 1
                Next

                ' The workbook is saved with the format code in formato, then closed without a
                ' prompt, and Quit ends the Excel instance.
                miApp.ActiveWorkbook.SaveAs(fileName:=archivo, FileFormat:=formato, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
                miApp.ActiveWorkbook.Close(False)
                miApp.Quit()
            End With

        Catch ex As Exception

            MessageBox.Show("ExportaPercDeducToExcel : " & ex.Message)

            ' On failure, the workbook is closed unsaved. Quit sits in Finally, so Excel is told
            ' to exit even if Close throws.
            If miApp IsNot Nothing Then
                Try
                    If miApp.ActiveWorkbook IsNot Nothing Then miApp.ActiveWorkbook.Close(False)
                Finally
                    miApp.Quit()
                End Try
            End If

        End Try
    End Sub

End Class

End Namespace
