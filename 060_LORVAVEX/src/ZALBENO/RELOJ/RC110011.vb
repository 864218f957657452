' Edits the clock configurations of every company. On load, the company combo and the read-only
' list are filled. Picking a row fetches that clock's full CLS_RelojInfo into the property grid,
' and mRelojInfo is the one object that save and delete then act on. An Id of 0 marks a clock that
' is not stored yet. Saving inserts or updates the clock and then reloads the list, keeping the
' saved clave selected; deleting reloads with no clave, and an empty list falls back to a blank
' new clock.
Option Compare Text

Imports System.ComponentModel
Imports LORVAVEX.ESPIRIT.Layers

Namespace ZALBENO.RELOJ
''' <summary>
''' "Configuración Reloj" (clave 11.11): los relojes de cada empresa (dbRECONFIG). La lista trae todos; el seleccionado
''' se edita en la rejilla de propiedades (CLS_RelojInfo: lector, corte del día, tiempo entre checadas, mensajes que
''' muestra, claves de incidencias, ...). Nuevo parte de un reloj en blanco de la empresa elegida; Grabar lo inserta
''' (clave nueva en la empresa) o lo actualiza y lo vuelve a leer; Borrar elimina la configuración.
''' </summary>
Public Class RC110011

    Private mRelojBAL As New CLS_RelojBusinessObject
    Private mRelojInfo As CLS_RelojInfo
    ''' <summary>
    ''' Replaced on every CargaRelojes call. Its TableName has to equal the table style's
    ''' MappingName "RELOJES", or the grid ignores the columns built in SetTableStyle.
    ''' </summary>
    Private dtRELOJES As DataTable

#Region "Procedimientos Generales para el Formulario"

    Private Sub RC110011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim dtEmpresas As DataTable = mRelojBAL.GetEmpresasReloj()
            cmbEmpresa.DataSource = dtEmpresas
            cmbEmpresa.DisplayMember = "DESCRIPCION"
            cmbEmpresa.ValueMember = "CLAVE"
            SetTableStyle()
            CargaRelojes("")
        Catch ex As Exception
            MessageBox.Show("RC110011_Load : " & ex.Message)
        End Try
    End Sub

    Private Sub RC110011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub SetTableStyle()
        ' Index 0 must already exist on the grid; otherwise this line throws.
        Dim tsGrid As DataGridTableStyle = dgRelojes.TableStyles(0)
        tsGrid.MappingName = "RELOJES"
        ' Each entry is {column, header, width}. The width is text that CInt parses, so it must be
        ' numeric.
        For Each col As String() In New String()() {New String() {"CLAVE_EMPRESA", "Empresa", "60"}, New String() {"CLAVE_RELOJ", "Clave", "50"},
                                                   New String() {"desc_reloj", "Descripción", "160"}, New String() {"ip", "Ip Lector", "90"}}
            Dim tbCol As New DataGridTextBoxColumn
            tbCol.MappingName = col(0)
            tbCol.HeaderText = col(1)
            tbCol.Width = CInt(col(2))
            tbCol.NullText = ""
            tsGrid.GridColumnStyles.Add(tbCol)
        Next
        ' The list is display-only; every edit goes through pgReloj.
        tsGrid.ReadOnly = True
        tsGrid.RowHeadersVisible = False
    End Sub

    ''' <summary>Recarga la lista y deja seleccionado el reloj con esta clave (el primero si no está).</summary>
    Private Sub CargaRelojes(ByVal ClaveReloj As String)
        dtRELOJES = mRelojBAL.GetConfiguracionesReloj()
        dtRELOJES.TableName = "RELOJES"
        dtRELOJES.DefaultView.AllowNew = False
        dgRelojes.DataSource = dtRELOJES
        Dim renglon As Integer = 0
        ' The loop never exits early, and it matches by clave alone, so the last matching row
        ' wins. With rows "01", "02", "01" and ClaveReloj "01", renglon ends at 2. No match leaves
        ' row 0. Both sides are trimmed, and Option Compare Text makes the test case-insensitive.
        For i As Integer = 0 To dtRELOJES.Rows.Count - 1
            If dtRELOJES.Rows(i)("CLAVE_RELOJ").ToString.Trim = ClaveReloj.Trim Then renglon = i
        Next
        If dtRELOJES.Rows.Count > 0 Then
            dgRelojes.CurrentRowIndex = renglon
            dgRelojes.Select(renglon)
            MuestraReloj(dtRELOJES.Rows(renglon))
        Else
            ' With no clocks stored, the form switches to a blank new clock, so mRelojInfo never
            ' keeps a row that is gone.
            btnNuevo_Click(Nothing, EventArgs.Empty)
        End If
    End Sub

    Private Sub MuestraReloj(ByVal dr As DataRow)
        ' The full configuration is fetched by company and clave. The company, active flag and PC
        ' name are then taken from the list row instead.
        mRelojInfo = mRelojBAL.GetConfiguracionRelojByEmpresa(dr("CLAVE_EMPRESA").ToString, dr("CLAVE_RELOJ").ToString)
        mRelojInfo.ClaveEmpresa = dr("CLAVE_EMPRESA").ToString.Trim
        mRelojInfo.Reloj_Activo = dr("reloj_activado").ToString
        mRelojInfo.Nombre_Pc = dr("nombre_pc").ToString
        cmbEmpresa.SelectedValue = mRelojInfo.ClaveEmpresa
        ' The company is locked for stored clocks. Save only copies it from the combo when Id = 0,
        ' and only btnNuevo_Click unlocks it.
        cmbEmpresa.Enabled = False
        pgReloj.SelectedObject = mRelojInfo
        btnBorrar.Enabled = True
        sbpMensaje.Text = String.Format("Reloj {0} de la empresa {1}", mRelojInfo.Clave.Trim, mRelojInfo.ClaveEmpresa)
    End Sub

    Private Sub dgRelojes_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgRelojes.CurrentCellChanged
        Try
            Dim cm As BindingManagerBase = dgRelojes.BindingContext(dgRelojes.DataSource, dgRelojes.DataMember)
            ' Position is negative when the list has no rows, so nothing is shown then.
            If cm.Position >= 0 Then MuestraReloj(DirectCast(cm.Current, DataRowView).Row)
        Catch ex As Exception
            MessageBox.Show("dgRelojes_CurrentCellChanged : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

#End Region

#Region "Configuracion"

    ''' <summary>Un reloj nuevo con los valores con que arranca CLS_RelojInfo y el corte del día en 12 horas.</summary>
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        ' Replacing mRelojInfo detaches the grid's row. Save and delete treat this object as
        ' unsaved through its Id of 0.
        mRelojInfo = New CLS_RelojInfo
        mRelojInfo.HorasCorteDia = 12
        mRelojInfo.IdLector = 1
        mRelojInfo.Reloj_Activo = "NO"
        ' Sin horario nocturno: la fecha cero de SQL Server (la de CLS_RelojInfo no cabe en un datetime).
        mRelojInfo.Horario_Nocturno = New Date(1900, 1, 1)
        cmbEmpresa.Enabled = True
        pgReloj.SelectedObject = mRelojInfo
        ' There is nothing stored to delete yet.
        btnBorrar.Enabled = False
        sbpMensaje.Text = "Reloj nuevo: capture su clave y elija la empresa."
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        Try
            If mRelojInfo Is Nothing Then Exit Sub
            ' If() turns a Nothing clave into "" before Trim, so an empty or missing clave stops
            ' the save.
            If If(mRelojInfo.Clave, "").Trim = "" Then
                MessageBox.Show("Capture la clave del reloj.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If mRelojInfo.Id = 0 Then mRelojInfo.ClaveEmpresa = CStr(cmbEmpresa.SelectedValue).Trim
            ' Los textos sin capturar van vacíos: la lectura de dbRECONFIG no acepta NULL en ellos.
            For Each p As PropertyDescriptor In TypeDescriptor.GetProperties(mRelojInfo)
                ' Every writable String property still set to Nothing becomes "". Read-only
                ' properties and non-string properties are left as they are.
                If p.PropertyType Is GetType(String) AndAlso Not p.IsReadOnly AndAlso p.GetValue(mRelojInfo) Is Nothing Then p.SetValue(mRelojInfo, "")
            Next
            ' Trimmed before the duplicate check and the reload, so both use the same value the
            ' list will show.
            mRelojInfo.Clave = mRelojInfo.Clave.Trim
            If mRelojInfo.Id = 0 Then
                ' Uniqueness is checked per company, and only when inserting.
                If mRelojBAL.GetExisteClave(mRelojInfo.ClaveEmpresa, mRelojInfo.Clave) Then
                    MessageBox.Show("La empresa ya tiene un reloj con esa clave.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                mRelojBAL.InsertConfiguracion(mRelojInfo)
            Else
                mRelojBAL.UpdateConfiguracion(mRelojInfo)
            End If
            ' Reselects by clave alone. If another company has the same clave, the last row
            ' holding it is selected.
            CargaRelojes(mRelojInfo.Clave)
            sbpMensaje.Text = String.Format("Reloj {0} grabado.", mRelojInfo.Clave.Trim)
        Catch ex As Exception
            MessageBox.Show("btnGrabar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBorrar.Click
        Try
            If mRelojInfo Is Nothing OrElse mRelojInfo.Id = 0 Then Exit Sub
            ' The count only appears in the confirmation text; deletion goes ahead whatever the
            ' count is.
            Dim checadas As Integer = mRelojBAL.GetSumaRegistros(mRelojInfo.Id)
            If MessageBox.Show(String.Format("El reloj {0} tiene {1} checadas registradas. ¿Borrar su configuración?", mRelojInfo.Clave.Trim, checadas), "Configuración Reloj", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                mRelojBAL.DeleteConfiguracionByEmpresa(mRelojInfo.ClaveEmpresa, mRelojInfo.Id)
                CargaRelojes("")
            End If
        Catch ex As Exception
            MessageBox.Show("btnBorrar_Click : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
End Namespace
