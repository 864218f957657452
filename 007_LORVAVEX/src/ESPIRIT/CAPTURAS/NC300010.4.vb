' Handles one worker's monthly accumulated amounts per concept for a year, plus printing and Excel
' export. The grid dgMensual lists the concept rows. Edit and Add switch to an entry layout: the
' grid shrinks to 264 and is disabled, the worker and year boxes are locked, and pnlbotonesM2
' comes forward. Save and Cancel restore height 352 and pnlbotonesM1. Save decides between update
' and insert from whether txtClaveMensual is enabled, and concept keys are checked against
' dtCATALOGO, with lContinua keeping the LostFocus check out of the way while the help lookup
' runs.
Option Strict Off
Option Explicit On
Imports LORVAVEX.PROCNASA.Funciones
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.VisualBasic.FileIO
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form
    'Variables visuales para las Globales

#Region "Eventos de los controles del Acumulado Mensual"

    ''' <summary>
    ''' Enters edit mode with the selected row's values. The concept key box is disabled here, and
    ''' that disabled state is what later sends Save down the update path.
    ''' </summary>
    Private Sub btnEditarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditarMensual.Click
        dgMensual.Enabled = False
        dgMensual.Height = 264
        txtClaveMensual.Enabled = False
        txtConceptoMensual.Enabled = False
        txtClaveMensual.BackColor = Color.White
        txtConceptoMensual.BackColor = Color.White
        ' Worker and year stay fixed while editing because Save and Delete pass them as part of
        ' the record key.
        txtClave.Enabled = False
        txtAnio.Enabled = False
        txtClave.BackColor = Color.White
        txtAnio.BackColor = Color.White

        Try
            'Obtención de los datos en el control
            Dim dtDatosG As DataTable = dgMensual.DataSource
            If Not dtDatosG Is Nothing Then
                If dtDatosG.Rows.Count > 0 Then
                    Dim drFilaC As DataRow
                    ' The BindingManagerBase for the grid's own DataSource and DataMember tracks
                    ' the selected row, so Current is that row. The cast to DataRowView requires
                    ' the grid to be bound to a DataTable or DataView.
                    Dim cmCurrencyManager As BindingManagerBase = Me.dgMensual.BindingContext(Me.dgMensual.DataSource, Me.dgMensual.DataMember)
                    drFilaC = CType(cmCurrencyManager.Current, DataRowView).Row
                    txtClaveMensual.Text = drFilaC("CLAVE_CONCEPTO")
                    txtConceptoMensual.Text = drFilaC("descripcion")
                    txtEnero.Text = drFilaC("enero")
                    txtFebrero.Text = drFilaC("febrero")
                    txtMarzo.Text = drFilaC("marzo")
                    txtAbril.Text = drFilaC("abril")
                    txtMayo.Text = drFilaC("mayo")
                    txtJunio.Text = drFilaC("junio")
                    txtJulio.Text = drFilaC("julio")
                    txtAgosto.Text = drFilaC("agosto")
                    txtSeptiembre.Text = drFilaC("septiembre")
                    txtOctubre.Text = drFilaC("octubre")
                    txtNoviembre.Text = drFilaC("noviembre")
                    txtDiciembre.Text = drFilaC("diciembre")
                End If
            End If
            ' Swaps the visible button panel for the entry panel; Cancel and Save bring
            ' pnlbotonesM1 back.
            pnlbotonesM2.BringToFront()
            txtEnero.Focus()
        Catch ex As Exception
            MessageBox.Show("btnEditarMensual_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves entry mode without saving; the month boxes keep their text until the next Edit or Add
    ''' overwrites them.
    ''' </summary>
    Private Sub btnCancelarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelarMensual.Click
        dgMensual.Height = 352
        pnlbotonesM1.BringToFront()
        dgMensual.Enabled = True
        txtClave.Enabled = True
        txtAnio.Enabled = True
    End Sub

    Private Sub btnGrabarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabarMensual.Click
        ' Only emptiness is checked here. Text such as "abc" passes this check, then CDbl below
        ' throws, the Catch shows the message, and the form stays in entry mode.
        If txtEnero.Text = "" Or txtFebrero.Text = "" Or txtMarzo.Text = "" Or _
           txtAbril.Text = "" Or txtMayo.Text = "" Or txtJunio.Text = "" Or _
           txtJulio.Text = "" Or txtAgosto.Text = "" Or txtSeptiembre.Text = "" Or _
           txtOctubre.Text = "" Or txtNoviembre.Text = "" Or txtDiciembre.Text = "" Then
            'No se aceptan campos en blanco
            MessageBox.Show("No se Aceptan Campos en Blanco", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
        ' Edit sets txtClaveMensual.Enabled to False and Add sets it to True, so whichever button
        ' opened entry mode picks the call made here.
        If txtClaveMensual.Enabled = False Then 'Este dato indica que es modo de actualización, en caso contrario es modo de inserción
            mGENERAL.UpdateAcumuladoMensualTrabajador(txtAnio.Text, txtClave.Text, txtClaveMensual.Text, CDbl(txtEnero.Text), CDbl(txtFebrero.Text), CDbl(txtMarzo.Text), CDbl(txtAbril.Text), _
                                       CDbl(txtMayo.Text), CDbl(txtJunio.Text), CDbl(txtJulio.Text), CDbl(txtAgosto.Text), CDbl(txtSeptiembre.Text), _
                                       CDbl(txtOctubre.Text), CDbl(txtNoviembre.Text), CDbl(txtDiciembre.Text), FiltroEmpresa.Trim)
            MessageBox.Show("Acumulado Actualizado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The grid is reloaded before the layout is restored, so it shows the stored values
            ' when it is re-enabled.
            GetAcumuladosMensual_(txtClave.Text, cmbOperacion.SelectedIndex)
            dgMensual.Height = 352
            pnlbotonesM1.BringToFront()
            dgMensual.Enabled = True
            txtClave.Enabled = True
            txtAnio.Enabled = True
        Else
            'Inserta el acumulado de no existir
            mGENERAL.InsertAcumuladoMensualTrabajador(txtAnio.Text, txtClave.Text, txtClaveMensual.Text, CDbl(txtEnero.Text), CDbl(txtFebrero.Text), CDbl(txtMarzo.Text), CDbl(txtAbril.Text), _
                                       CDbl(txtMayo.Text), CDbl(txtJunio.Text), CDbl(txtJulio.Text), CDbl(txtAgosto.Text), CDbl(txtSeptiembre.Text), _
                                       CDbl(txtOctubre.Text), CDbl(txtNoviembre.Text), CDbl(txtDiciembre.Text), FiltroEmpresa.Trim)
            MessageBox.Show("Acumulado Agregado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            GetAcumuladosMensual_(txtClave.Text, cmbOperacion.SelectedIndex)
            dgMensual.Height = 352
            pnlbotonesM1.BringToFront()
            dgMensual.Enabled = True
            txtClave.Enabled = True
            txtAnio.Enabled = True
        End If
        Catch ex As Exception
            MessageBox.Show("btnGrabarMensual_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enters insert mode: the concept key box is cleared and enabled, while the description box
    ''' stays disabled and is only filled by the catalog lookup on LostFocus.
    ''' </summary>
    Private Sub btnAgregarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregarMensual.Click
        dgMensual.Enabled = False
        dgMensual.Height = 264
        txtClaveMensual.Text = ""
        txtConceptoMensual.Text = ""
        txtClaveMensual.Enabled = True
        txtConceptoMensual.Enabled = False
        txtConceptoMensual.BackColor = Color.White
        txtClave.Enabled = False
        txtAnio.Enabled = False
        txtClave.BackColor = Color.White
        txtAnio.BackColor = Color.White
        pnlbotonesM2.BringToFront()

        'Inicializar con ceros todos los mese
        txtEnero.Text = 0
        txtFebrero.Text = 0
        txtMarzo.Text = 0
        txtAbril.Text = 0
        txtMayo.Text = 0
        txtJunio.Text = 0
        txtJulio.Text = 0
        txtAgosto.Text = 0
        txtSeptiembre.Text = 0
        txtOctubre.Text = 0
        txtNoviembre.Text = 0
        txtDiciembre.Text = 0
        ' Every month box starts at 0, so months the user leaves untouched pass Save's blank check
        ' and are stored as 0. Focus goes to the key box, so leaving it runs the LostFocus lookup.
        txtClaveMensual.Focus()
    End Sub

    Private Sub ayudaConceptosMensual_()
        Try
            'Proceso de ayuda de conceptos
            Dim drFilaConceptos As DataRow
            ' Passes the catalog table, the current key text and the column/caption pairs; when a
            ' row comes back, the key box gets its trimmed CLAVE_CONCEPTO, and when Nothing comes
            ' back the text is left as typed.
            drFilaConceptos = ayudaF4x_(dtCATALOGO, txtClaveMensual.Text, "Ayuda de conpetos", "CLAVE_CONCEPTO", "Clave", "descripcion", "Descripción", "", "", "", "")
            If Not drFilaConceptos Is Nothing Then
                txtClaveMensual.Text = Trim(drFilaConceptos("CLAVE_CONCEPTO"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaConceptosMensual_ : " + ex.Message)
        End Try
    End Sub

    Private Sub txtClaveMensual_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveMensual.DoubleClick
        'Ayuda de conceptos
        lContinua = False
        ' While the help runs, focus leaves the key box; with lContinua False, the LostFocus
        ' handler skips its validation until the flag is set back to True.
        Call ayudaConceptosMensual_()
        lContinua = True
    End Sub

    Private Sub txtClaveMensual_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveMensual.KeyDown
		' F4 opens the same concept help as a double-click, with the same lContinua guard around
		' it.
		If e.KeyCode = Keys.F4 Then
			lContinua = False
			Call ayudaConceptosMensual_()
			lContinua = True
		End If
	End Sub

	Private Sub txtClaveMensual_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveMensual.LostFocus
        Try
            ' Validation runs only outside the help lookup, and only for a non-blank key; a blank
            ' key is left alone.
            If lContinua Then
                If txtClaveMensual.Text.Trim <> String.Empty Then
                    'Mostrar los datos del concepto
                    Dim drFilaC As DataRow
                    ' Exact match on CLAVE_CONCEPTO against the catalog table; when several rows
                    ' match, only the first is used.
                    Dim rows() As DataRow = dtCATALOGO.Select("CLAVE_CONCEPTO='" & txtClaveMensual.Text & "'")
                    If rows.Length > 0 Then
                        drFilaC = rows(0)
                        ' The key is replaced with the catalog's trimmed value, the description is
                        ' filled, and focus moves on to January.
                        txtClaveMensual.Text = Trim(drFilaC("CLAVE_CONCEPTO"))
                        txtConceptoMensual.Text = drFilaC("descripcion")
                        txtEnero.Focus()
                    Else
                        ' For an unknown key, both boxes are cleared and focus is returned to the
                        ' key box.
                        MessageBox.Show("Concepto no existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        txtClaveMensual.Text = ""
                        txtConceptoMensual.Text = ""
                        txtClaveMensual.Focus()
                    End If
                End If
            End If
        Catch eError As Exception
            MessageBox.Show("txtClaveMensual_LostFocus : " + eError.Message)
        End Try
    End Sub

    Private Sub txtClaveMensual_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveMensual.GotFocus
    End Sub

    Private Sub btnBorrarMensual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrarMensual.Click
        'Borrar el concepto del acumulado mensual
        Dim drFilaC As DataRow
        ' This needs a current row, and this handler has no Count check around it.
        Try
        ' Takes the selected row the same way Edit does. The delete key is year, worker and that
        ' row's CLAVE_CONCEPTO, not the text in txtClaveMensual.
        Dim cmCurrencyManager As BindingManagerBase = Me.dgMensual.BindingContext(Me.dgMensual.DataSource, Me.dgMensual.DataMember)
        drFilaC = CType(cmCurrencyManager.Current, DataRowView).Row
        ' Button1 (Yes) is the default button, so pressing Enter confirms the deletion.
        If MessageBox.Show("¿Desea Eliminar el Concepto : " & RTrim(drFilaC("CLAVE_CONCEPTO")) & " del Acumulado Mensual del Trabajador? ", "Seleccione una opción", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            mGENERAL.DeleteAcumuladoMensualTrabajador(txtAnio.Text, txtClave.Text, drFilaC("CLAVE_CONCEPTO"), FiltroEmpresa.Trim)
            MessageBox.Show("Acumulado Eliminado Satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The grid is reloaded so the deleted concept disappears from it.
            GetAcumuladosMensual_(txtClave.Text, cmbOperacion.SelectedIndex)
        End If
        Catch ex As Exception
            MessageBox.Show("btnBorrarMensual_Click : " + ex.Message)
        End Try
    End Sub

#End Region

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Try
        ' Report parameters are set by name on the report object before it is handed to the
        ' viewer.
        Dim CReporte As New NC300011_R2

        'Validamos los parametros para Crystal Reports
        CReporte.SetParameterValue("@CLAVE_EMPRESA", FiltroEmpresa.Trim)
        ' CInt on an empty or non-numeric year throws, and the Catch shows the message without
        ' opening the viewer.
        CReporte.SetParameterValue("@EJERCICIO", CInt(txtAnio.Text.Trim))
        ' Only the worker key is wrapped in single quotes; for example, 123 is passed as '123',
        ' while company and year are passed unquoted.
        CReporte.SetParameterValue("@CLAVE_TRABAJADOR", "'" & txtClave.Text.Trim & "'")
        CReporte.SetParameterValue("@MOSTRAR", "D")
        CReporte.SetParameterValue("@SOLO_DIFERENCIAS", "NO")
        CReporte.SetParameterValue("@AGRUPARPOR", "General")
        ' The same operation index used to load the grid is passed; it is -1 when nothing is
        ' selected in cmbOperacion.
        CReporte.SetParameterValue("@Operacion", cmbOperacion.SelectedIndex)

        'Mostramos el CrystalReport
        Dim VisorC As New CR_VISOR
        ' Logon runs on the report before it becomes the viewer's source; ShowDialog keeps this
        ' form blocked until the viewer closes.
        VisorC.ReporteLogon(CReporte)
        VisorC.crvVisor.ReportSource = CReporte
        VisorC.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click : " + ex.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaAcumuladosToExcel(dgAnual, dgBimestral, dgMensual)
    End Sub

    ''' <summary>
    ''' Copies a DataTable-bound DataGrid into a new Excel workbook through late-bound COM. Headers
    ''' come from the first table style, and values come from each row by the style's MappingName.
    ''' </summary>
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim noRenglon As Integer
        noRenglon = 1
        Try
            'Validaciones
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            'Variables
            Dim noColumna As Integer
            ' Each array holds 100 entries (indexes 0 to 99); a 101st kept column style raises
            ' IndexOutOfRangeException, which the Catch reports.
            Dim EncabezadoColumna(99) As String
            Dim dColumnas(99) As String
            noColumna = 0

            Dim column As DataColumn
            Dim style As DataGridTableStyle
            Dim TS1 As DataGridColumnStyle
            'Recorremos las columnas para obtener los nombres de las columnas
            If Datos.TableStyles(0) Is Nothing Then

            Else
                ' Styles whose trimmed header is "ID" are skipped; noColumna ends up as the number
                ' of kept columns, and both arrays are filled up to that count.
                style = CType(Datos.TableStyles(0), DataGridTableStyle)
                For Each TS1 In style.GridColumnStyles
                    If TS1.HeaderText.Trim = "ID" Then
                    Else
                        EncabezadoColumna(noColumna) = TS1.HeaderText
                        dColumnas(noColumna) = TS1.MappingName
                        noColumna = noColumna + 1
                    End If
                Next
            End If
            'Creamos una instancia para el objeto Excel
            Dim exApp As Object = CreateObject("Excel.Application")
            Dim filaInicial As Integer
            Dim renglon As DataRow
            Dim noColCiclo As Integer
            'Creamos un objeto temporal de Libro
            Dim exLibros
            ' This sets the culture of the whole calling thread to en-US and nothing here sets it
            ' back, so later culture-dependent conversions such as CDbl and CInt in this form run
            ' under en-US.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
            exLibros = exApp
            ' Must be set before Workbooks.Add so the new workbook is created with a single sheet.
            exLibros.SheetsInNewWorkbook = 1
            'Creamos una hoja de calculo
            exLibros.Workbooks.Add()
            'Nombramos las columnas
            exLibros.Worksheets(1).Select()
            ' Excel is shown before filling, so the user sees rows appear as they are written.
            exApp.Visible = True
            'Generamos los titulos de las columnas
            For filaInicial = 0 To noColumna - 1
                ' Excel cells are 1-based. With three kept columns, the headers go to row 1,
                ' columns 1 to 3, and the first data row goes to row 2.
                exLibros.Cells(noRenglon, filaInicial + 1).Value = EncabezadoColumna(filaInicial)
            Next
            noRenglon = noRenglon + 1
            'Recorremos los renglones
            For Each renglon In CType(Datos.DataSource, DataTable).Rows
                'Definimosq ue estamos en el primer renglón (los encabezados ya los generamos)
                filaInicial = 1
                noColCiclo = 0
                'Recorremos columnas
                For filaInicial = 0 To noColumna - 1
                    ' A second ID check, this time on MappingName; header-based skipping above
                    ' already removed columns titled "ID".
                    If dColumnas(filaInicial).Trim = "ID" Then
                    Else
                        'Renombramos columnas para exportar
                        exLibros.Cells(noRenglon, filaInicial + 1).Value = renglon.Item(dColumnas(filaInicial))
                    End If
                Next
                ' The next DataTable row goes on the next sheet row, so N rows end at sheet row
                ' N+1.
                noRenglon = noRenglon + 1
            Next
            'Liberamos la memoria del objeto interop
            exLibros = Nothing
            ' This releases this code's COM reference; Excel stays open and visible with the
            ' workbook, and the user closes it.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(exApp)
        Catch exc As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & exc.Message)
        End Try
    End Sub

End Class
End Namespace
