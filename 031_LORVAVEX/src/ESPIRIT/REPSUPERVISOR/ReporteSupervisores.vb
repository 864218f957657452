' Builds a supervisor report for one company: the user picks a company, checks supervisors from
' that company's list, and then loads the workers assigned to them into a grid. The grid's rows
' can be exported to an Excel sheet or shown as a report. The company key and the supervisor
' filter text built when the grid is loaded are kept in fields and reused by both the export and
' the report. The Excel and report buttons stay disabled until the grid has been filled, so
' neither runs on empty input.
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.REPSUPERVISOR
    Public Class ReporteSupervisores

        Dim dtCOMPANIAS, dtSUPERVISORES, dtUSUARIOS As DataTable
        ''' <summary>
        ''' Stays False while the company combo is being bound, because setting DataSource and
        ''' SelectedIndex raises SelectedIndexChanged. This keeps FiltraPorEmpresa from running
        ''' until the combo is ready.
        ''' </summary>
        Dim lContinua As Boolean = False
        ''' <summary>
        ''' Holds the company key read from the combo. The supervisor list, the grid query and the
        ''' report parameter all use it.
        ''' </summary>
        Dim _filtrocveempresa As String
        ''' <summary>
        ''' Holds the filter text built in btnAceptar_Click, such as "(clave_trabajador in
        ''' ('A1','B2'))". It is Nothing until that button is first clicked.
        ''' </summary>
        Dim _cadenaSupervisores As String
        Dim conn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim var As String

        Private Sub ReporteSupervisores_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Column styles are added first, so the grid already has its layout when data is bound
            ' to it later.
            SetTableStyle_()
            SetCatalogosGenerales_()
            btnExcel.Enabled = False
            ' The grid is empty at this point, so export and report are turned off even after
            ' SetCatalogosGenerales_ has turned controls on.
            btnReporte.Enabled = False
        End Sub

        Private Sub SetCatalogosGenerales_()

            ' Loads the companies for the logged-in user's login. With no rows, every dependent
            ' control is disabled and lContinua stays False, so later combo changes do nothing.
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())
            If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS

                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"

                cmbEmpresa.SelectedIndex = 0

                ' HabilitaDesa(True) runs first and FiltraPorEmpresa then turns Excel and Report
                ' back off. In every path the two buttons end disabled until a grid load succeeds.
                HabilitaDesa(True)
                FiltraPorEmpresa()

                ' Raised only after the explicit first FiltraPorEmpresa call, so company changes
                ' the user makes afterwards reload the supervisor list.
                lContinua = True

            Else
                HabilitaDesa(False)
            End If

        End Sub

        Private Sub FiltraPorEmpresa()

            ' SelectedValue is the CLAVE_COMPANIA of the chosen row. It is upper-cased and trimmed
            ' before each lookup.
            _filtrocveempresa = cmbEmpresa.SelectedValue
            dtSUPERVISORES = CLS_CATALOGOS.GetRelojSupervisores(_filtrocveempresa.ToUpper().Trim())
            If dtSUPERVISORES IsNot Nothing AndAlso dtSUPERVISORES.Rows.Count > 0 Then
                chkSupervisores.DataSource = dtSUPERVISORES

                chkSupervisores.DisplayMember = "Nombre"
                chkSupervisores.ValueMember = "clave_trabajador"
                HabilitaDesa(True)
                ' A change of company makes any grid already loaded out of date. The buttons stay
                ' off until Aceptar runs again for the new company.
                btnExcel.Enabled = False
                btnReporte.Enabled = False
            Else
                ' When the company has no supervisors, the list, the grid and every action button
                ' are disabled.
                HabilitaDesa(False)
            End If

        End Sub

        Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
            Try
                Dim WSlKeys As String = "clave_trabajador"
                ' CheckedItems holds the bound row objects, not the keys. Each item is therefore
                ' made the selected item so that SelectedValue, through ValueMember, gives its
                ' clave_trabajador. As a side effect the selection ends on the last checked item.
                Dim items As CheckedListBox.CheckedItemCollection = chkSupervisores.CheckedItems
                Dim claveSuper As String
                If items.Count > 0 Then
                    _cadenaSupervisores = "(" & WSlKeys & " in ("
                    For i As Integer = 0 To items.Count - 1
                        chkSupervisores.SelectedItem = items(i)
                        claveSuper = chkSupervisores.SelectedValue.ToString().Trim()

                        ' Each key is wrapped in quotes with embedded quotes doubled. For example,
                        ' checked keys A1 and B'2 give "(clave_trabajador in ('A1','B''2'))".
                        _cadenaSupervisores &= "'" & claveSuper.Replace("'", "''") & "'"
                        If i < items.Count - 1 Then
                            _cadenaSupervisores &= ","
                        End If
                    Next
                    _cadenaSupervisores &= "))"
                Else
                    ' With nothing checked, the filter still has valid syntax but only matches an
                    ' empty key.
                    _cadenaSupervisores = "(" & WSlKeys & " in (''))"
                End If

                dtUSUARIOS = ZALBENO.REPSUPERVISOR.CLS_CATALOGOS.GetSupervisorUsuariosByEmpresa(_filtrocveempresa.ToUpper().Trim(), _cadenaSupervisores)
                If dtUSUARIOS IsNot Nothing AndAlso dtUSUARIOS.Rows.Count > 0 Then
                    dgDatos.DataSource = dtUSUARIOS
                    btnExcel.Enabled = True
                    btnReporte.Enabled = True
                    ' Focuses the first row once the grid has been bound to a table that has at
                    ' least one row.
                    dgDatos.Select(0)
                Else
                    dgDatos.DataSource = Nothing
                    btnExcel.Enabled = False
                    btnReporte.Enabled = False
                End If


            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Turns the list, the select button, the grid and the three action buttons on or off
        ''' together. The combo and Cancelar are not affected.
        ''' </summary>
        Private Sub HabilitaDesa(ByVal Valor As Boolean)
            chkSupervisores.Enabled = Valor
            btnSeleccionar.Enabled = Valor
            dgDatos.Enabled = Valor
            btnAceptar.Enabled = Valor
            btnExcel.Enabled = Valor
            btnReporte.Enabled = Valor

        End Sub

        Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
            If lContinua = True Then
                FiltraPorEmpresa()
            End If
        End Sub

        Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
            Me.Dispose(True)
        End Sub

        Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
            selecdeselec(chkSupervisores, btnSeleccionar, 1)
        End Sub

        Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
            ' The button's first letter tracks its state. "S" means checking will happen next, and
            ' any other letter means unchecking.
            Dim selecSupervisores As String = Mid(boton.Text, 1, 1)
            ' An empty selection always leads to checking all items, whatever the button text
            ' says.
            If chkList.CheckedItems.Count = 0 Or selecSupervisores = "S" Then
                CheckListItems_(chkList)
                ' Rewrites the caption. For example, "Seleccionar" becomes "Deseleccionar", and
                ' the Else branch turns it back again.
                boton.Text = boton.Text.Replace("S", "Des")
            Else
                UnCheckListItems_(chkList)
                boton.Text = boton.Text.Replace("Des", "S")
            End If
        End Sub

        Public Sub CheckListItems_(ByVal chkList As CheckedListBox)

            Dim i As Integer
            For i = 0 To chkList.Items.Count - 1
                chkList.SetItemCheckState(i, CheckState.Checked)
                chkList.SetItemChecked(i, True)
            Next

        End Sub

        Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
            For i As Integer = 0 To chkList.Items.Count - 1
                chkList.SetItemCheckState(i, CheckState.Unchecked)
                chkList.SetItemChecked(i, False)
            Next
        End Sub
        Private Sub SetTableStyle_()

            'se da el formato
            Try

                Dim Col As DataGridTextBoxColumn

                dgDatos.AllowNavigation = True

                ' Uses the first table style already defined on the grid. If there is none, the
                ' exception is caught and shown. The order of the columns added here is the order
                ' of the Excel columns as well.
                Dim ts As DataGridTableStyle = dgDatos.TableStyles(0)

                'Clave Supervisor
                Col = New DataGridTextBoxColumn
                ' Each MappingName has to match a column name in the table returned by the grid
                ' query, or that column is not shown.
                Col.MappingName = "CLAVE_SUPERVISOR"
                Col.HeaderText = "Clave Supervisor"
                Col.Alignment = HorizontalAlignment.Left
                Col.Width = 70
                ts.GridColumnStyles.Add(Col)

                'Nombre Supervisor
                Col = New DataGridTextBoxColumn
                Col.MappingName = "NOMBRE_SUPERVISOR"
                Col.HeaderText = "Nombre Supervisor"
                Col.Alignment = HorizontalAlignment.Left
                Col.Width = 200
                ts.GridColumnStyles.Add(Col)

                'Clave Trabajador
                Col = New DataGridTextBoxColumn
                Col.MappingName = "CLAVE_TRABAJADOR"
                Col.HeaderText = "Clave Trabajador"
                Col.Alignment = HorizontalAlignment.Left
                Col.Width = 70
                ts.GridColumnStyles.Add(Col)

                'Nombre Trabajador
                Col = New DataGridTextBoxColumn
                Col.MappingName = "NOMBRE_TRABAJADOR"
                Col.HeaderText = "Nombre Trabajador"
                Col.Alignment = HorizontalAlignment.Left
                Col.Width = 200
                ts.GridColumnStyles.Add(Col)

                'Departamento del Trabajador
                Col = New DataGridTextBoxColumn
                Col.MappingName = "CLAVE_DEPTO"
                Col.HeaderText = "Clave Departamento"
                Col.Alignment = HorizontalAlignment.Left
                Col.Width = 70
                ts.GridColumnStyles.Add(Col)

                'Departamento del Trabajador
                Col = New DataGridTextBoxColumn
                Col.MappingName = "DES_DEPTO"
                Col.HeaderText = "Descripcion Departamento"
                Col.Alignment = HorizontalAlignment.Left
                Col.Width = 200
                ts.GridColumnStyles.Add(Col)

                'Puesto
                Col = New DataGridTextBoxColumn
                Col.MappingName = "CLAVE_PUESTO"
                Col.HeaderText = "Clave Puesto"
                Col.Alignment = HorizontalAlignment.Left
                Col.Width = 70
                ts.GridColumnStyles.Add(Col)

                'Descripcion Puesto
                Col = New DataGridTextBoxColumn
                Col.MappingName = "DES_PUESTO"
                Col.HeaderText = "Descripcion Puesto"
                Col.Alignment = HorizontalAlignment.Left
                Col.Width = 200
                ts.GridColumnStyles.Add(Col)

                ' Makes the grid display-only, so the bound table is not edited through it.
                ts.ReadOnly = True

            Catch ex As Exception
                MessageBox.Show("SetTableStyle_ : " & ex.Message)
            End Try
        End Sub

        Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click

            ' Export runs on the UI thread. The buttons are re-enabled afterward whether or not it
            ' succeeds, because ExportaDataGridToExcel catches its own errors.
            btnAceptar.Enabled = False
            btnExcel.Enabled = False
            btnReporte.Enabled = False
            btnCancelar.Enabled = False
            ExportaDataGridToExcel(dgDatos)
            btnAceptar.Enabled = True
            btnExcel.Enabled = True
            btnReporte.Enabled = True
            btnCancelar.Enabled = True
        End Sub
        Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
            Dim XlsApp As Object
            Try

                Dim i As Integer
                Dim Row As Int32

                Dim DR As DataRow

                Dim Col As DataColumn

                ' The fixed arrays hold up to 201 column styles, indexed 0 to 200. One more would
                ' raise an index error, which the Catch reports.
                Dim aHeaders(0 To 200) As String
                Dim aCSmap(0 To 200) As String

                Dim nColumnas As Int32
                Dim sHeader As String
                Dim sMapper As String

                Dim iconta As Integer

                If Datos.DataSource Is Nothing Then
                    MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Row = 1
                Dim Col1 As DataGridColumnStyle
                Dim TS As DataGridTableStyle

                i = 0
                nColumnas = 0

                ' Headers and mapping names come from the grid's column styles, not from the
                ' DataTable. Only the styled columns are exported, in grid order and with their
                ' on-screen captions.
                If Not Datos.TableStyles(0) Is Nothing Then
                    'Obtiene referencia al primer TableStyle que existe
                    TS = Datos.TableStyles(0)
                    'Y va recorriendo las columnas por medio de su enumerator
                    For Each Col1 In TS.GridColumnStyles
                        aHeaders(nColumnas) = Col1.HeaderText
                        aCSmap(nColumnas) = Col1.MappingName

                        nColumnas = nColumnas + 1
                    Next
                End If

                ' Excel is late-bound through COM, so the members of XlsApp are resolved at run
                ' time.
                XlsApp = CreateObject("Excel.Application")

                ' The thread's culture stays en-US after this method returns, so it affects later
                ' formatting on the same thread.
                System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")

                'Hoja de excel, no reportes
                With XlsApp
                    .SheetsInNewWorkbook = 1
                    .Workbooks.Add()
                    .Worksheets(1).Select()

                End With

                For i = 0 To nColumnas - 1

                    sHeader = aHeaders(i)

                    ' Excel cells are 1-based. Header i goes to row 1, column i+1, so the third
                    ' style goes to C1.
                    XlsApp.Cells(Row, i + 1).Value = sHeader
                Next

                Row = Row + 1
                ' The cast expects the grid's DataSource to be a DataTable, as bound in
                ' btnAceptar_Click. Data rows begin at sheet row 2.
                For Each DR In CType(Datos.DataSource, DataTable).Rows

                    i = 1
                    iconta = 0
                    For i = 0 To nColumnas - 1

                        sMapper = aCSmap(i)

                        XlsApp.Cells(Row, i + 1).Value = DR(sMapper.Trim())

                    Next
                    Row = Row + 1
                Next

                ' Shows the filled workbook to the user instead of saving it.
                XlsApp.Visible = True


            Catch ex As Exception
                MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            Finally
                If XlsApp IsNot Nothing Then
                    ' Releases only this method's reference to the Excel object. The visible
                    ' instance stays open for the user.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(XlsApp)
                End If
            End Try

        End Sub

        Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
            Try
                Dim ver As CR_VISOR
                Dim re As New ReporteSupervisoresSub

                ' The parameters are the same company key and supervisor filter used to fill the
                ' grid, so the report matches the rows on screen.
                re.SetParameterValue("@cveempresa", _filtrocveempresa.ToUpper().Trim())
                re.SetParameterValue("@filtrosup", _cadenaSupervisores.Trim())

                ver = New CR_VISOR
                ' ReporteLogon is called on the report before it is assigned as the viewer's
                ' source. ShowDialog then blocks until the viewer is closed.
                ver.ReporteLogon(re)
                ver.crvVisor.ReportSource = re
                ver.ShowDialog()
            Catch ex As Exception
                MessageBox.Show("btnReporte_Click : " & ex.Message)
            End Try
        End Sub
    End Class 'ReporteSupervisores
End Namespace
