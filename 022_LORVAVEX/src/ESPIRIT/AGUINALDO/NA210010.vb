' Shows one worker's absence records in a read-only grid, with a total of their quantities. The
' caller sets TablaAusentismos, SP_ClaveTrabajador and NombreTrabajador before the form loads,
' because the Load handler reads the backing fields only once. Load fills the labels, builds the
' grid's column styles, then binds the table and sums its cantidad column into txtTotal. Selecting
' any cell moves focus to the first column and highlights the whole row.
Namespace ESPIRIT.AGUINALDO
Public Class NA210010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The grid is bound straight to this table. If it is still Nothing at load, reading its Rows
    ''' throws, and the catch in SetDetalleAusentismos_ shows that error in a message box.
    ''' </summary>
    Dim dtAUSENTISMOS As DataTable
    Dim _sp_clave_trabajador As String
    Dim _sp_fecha_alta_reingreso As Date
    Dim _nombre_trabajador As String
    '*--------------------------------------------------------------------*
    '* Recolección de parámetros externos
    '*--------------------------------------------------------------------*
    Property TablaAusentismos() As DataTable
        Get
            Return dtAUSENTISMOS
        End Get
        Set(ByVal Value As DataTable)
            dtAUSENTISMOS = Value
        End Set
    End Property

    Public Property SP_ClaveTrabajador() As String
        Get
            SP_ClaveTrabajador = _sp_clave_trabajador
        End Get
        Set(ByVal Value As String)
            _sp_clave_trabajador = Value
        End Set
    End Property

    Public Property SP_FechaAltaReingreso() As Date
        Get
            SP_FechaAltaReingreso = _sp_fecha_alta_reingreso
        End Get
        Set(ByVal Value As Date)
            _sp_fecha_alta_reingreso = Value
        End Set
    End Property

    '*--------------------------------------------------------------------*
    '* Recolección de parámetros externos
    '*--------------------------------------------------------------------*
    Property NombreTrabajador() As String
        Get
            Return _nombre_trabajador
        End Get
        Set(ByVal Value As String)
            _nombre_trabajador = Value
        End Set
    End Property
    '*--------------------------------------------------------------------*
    '* CARGA DE FORMA
    '*--------------------------------------------------------------------*
    Private Sub NA210010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The labels are copied only here, so changing the properties after the form has loaded
        ' does not update them.
        lblClave.Text = _sp_clave_trabajador
        lblNombre.Text = _nombre_trabajador

        '*--------------------------------------------------------------------*
        '* Se da formato al datagrid
        SetTableStyle_()
        '*--------------------------------------------------------------------*
        SetDetalleAusentismos_()
    End Sub

    '*--------------------------------------------------------------------*
    '* SALIR DE LA FORMA
    '*--------------------------------------------------------------------*
    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Dispose closes the form and frees its resources, so this instance cannot be shown again.
        Me.Dispose(True)
    End Sub

    '*--------------------------------------------------------------------*
    '* HACE SELECCION DE RENGLON EN DATAGRID
    '*--------------------------------------------------------------------*
    Private Sub dgAusentismos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgAusentismos.CurrentCellChanged
        ' DataGridCell is a structure, so it can be filled without New. The code moves the current
        ' cell to column 0 of the clicked row and then selects that row, so any click highlights
        ' the full row.
        Dim mydatagridcell As DataGridCell
        mydatagridcell.RowNumber = dgAusentismos.CurrentRowIndex
        mydatagridcell.ColumnNumber = 0
        dgAusentismos.CurrentCell = mydatagridcell
        dgAusentismos.Select(mydatagridcell.RowNumber)
    End Sub

    '*--------------------------------------------------------------------*
    '* Se da formato al data grid 
    '*--------------------------------------------------------------------*
    Private Sub SetTableStyle_()
        Dim x As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            With tsAusentismos
                '*-----------------------------------------------------------*
                x = New DataGridTextBoxColumn()
                '* Columna oculta
                x.Width = 0
                ' This style has no MappingName and a width of 0, so it fills the first column
                ' slot without being visible.
                .GridColumnStyles.Add(x)


                '*-----------------------------------------------------------*
                x = New DataGridTextBoxColumn()
                '* Clave ausentismo
                x.MappingName = "CLAVE_AUSENTISMO"
                x.HeaderText = "Clave"
                x.Alignment = HorizontalAlignment.Center
                x.NullText = ""
                x.Width = 60
                .GridColumnStyles.Add(x)

                '*-----------------------------------------------------------*
                x = New DataGridTextBoxColumn()
                '* Descripcion
                x.MappingName = "descripcion"
                x.HeaderText = "Descripcion"
                x.Alignment = HorizontalAlignment.Left
                x.NullText = ""
                x.Width = 160
                .GridColumnStyles.Add(x)

                '*-----------------------------------------------------------*
                x = New DataGridTextBoxColumn()
                '* Clave rama
                x.MappingName = "CLAVE_RAMA"
                x.HeaderText = "Rama"
                x.Alignment = HorizontalAlignment.Center
                x.NullText = ""
                x.Width = 150
                .GridColumnStyles.Add(x)

                '*-----------------------------------------------------------*
                x = New DataGridTextBoxColumn()
                '* Cantidad
                x.MappingName = "cantidad"
                x.HeaderText = "Cantidad"
                x.Alignment = HorizontalAlignment.Right
                ' A null quantity is shown as 0, which matches how the total counts it.
                x.NullText = "0"
                x.Width = 60
                ' "##0" shows whole numbers only. For example, 2.6 is displayed as 3.
                x.Format = "##0"
                .GridColumnStyles.Add(x)

                ' The grid is only for viewing. Row headers are hidden, so selection is shown by
                ' the row highlight.
                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch objException As Exception
            ' An error is reported and not rethrown, so the form still loads with whatever styles
            ' were added before the failure.
            MessageBox.Show("SetTableStyle_ : " & objException.Message)
        End Try
    End Sub

    '*--------------------------------------------------------------------*
    '* Carga datagrid con los detalles de ausentismo
    '*--------------------------------------------------------------------*
    Private Sub SetDetalleAusentismos_()
        Dim drfila As DataRow
        Dim totalcantidad As Double = 0
        Try
            dgAusentismos.DataSource = dtAUSENTISMOS

            For Each drfila In dtAUSENTISMOS.Rows
                ' DBNull quantities count as 0. For example, rows with 3, null and 2.25 give 5.25.
                totalcantidad += IIf(Not IsDBNull(drfila("cantidad")), drfila("cantidad"), 0)
            Next
            ' The total uses the same "##0" format as the column, so 5.25 is shown as 5.
            txtTotal.Text = Format(totalcantidad, "##0")

        Catch objException As Exception
            ' Any failure, including a missing table or a missing cantidad column, is shown in a
            ' message box, and txtTotal keeps its earlier text.
            MessageBox.Show("SetDetalleAusentismos_ : " & objException.Message)
        End Try
    End Sub
End Class
End Namespace
