' Shows, in a read-only form, the IMSS bimonthly detail of one worker for a given bimestre and
' year, with a total of the amounts. The caller must set ClaveTrabajador, Bimestre, Anio and
' Nombre before the form loads, because Load reads the backing fields. Load first adds column
' styles to the grid, then binds it to the rows returned by
' CLS_IMSS.GetDetalleBimestralByTrabajador and sums them. Focus on the data controls is always
' redirected to the cancel button.
Imports System.ComponentModel

Namespace ZALBENO.IMSS
Public Class NC430010
    Inherits System.Windows.Forms.Form
#Region "Propiedades"

    ''' <summary>
    ''' Worker key; it is both the query parameter and the text shown in txtClave.
    ''' </summary>
    Private _CLAVE_TRABAJADOR As String
    ''' <summary>
    ''' Used in the query and in the header of the total column.
    ''' </summary>
    Private _bimestre As Integer
    Private _anio As Integer
    Private _nombre As String

    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property

    Public Property Bimestre() As Integer
        Get
            Return _bimestre
        End Get
        Set(ByVal Value As Integer)
            _bimestre = Value
        End Set
    End Property

    Public Property Anio() As Integer
        Get
            Return _anio
        End Get
        Set(ByVal Value As Integer)
            _anio = Value
        End Set
    End Property

    Public Property Nombre() As String
        Get
            Return _nombre
        End Get
        Set(ByVal Value As String)
            _nombre = Value
        End Set
    End Property
#End Region

#Region "Windows"

    Private Sub NC430010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Styles are added before binding so the custom columns are in place when the DataSource
        ' is set.
        SetTableStyle_()
        SetDetalleBimestral_()

        '-- Cargar los datos del empleado
        txtClave.Text = _CLAVE_TRABAJADOR
        txtNombre.Text = _nombre

    End Sub

    Private Sub NC430010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub

    Private Sub NC430010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Disposing the form also closes it; no result is handed back to the caller.
        Dispose(True)
    End Sub

#End Region

#Region "Rutinas"

#Region "Carga del DataGrid"
    '----------------------------------------------------
    ' Fecha:            Viernes 30/Enero/2003
    ' Descripción:      Cargar el tabulado del DataGrid.
    '----------------------------------------------------
    Private Sub SetDetalleBimestral_()

        Try
            Dim dt As DataTable
            Dim row As DataRow
            Dim total As Double

            ' The returned table is bound as is; the loop below only reads it to compute the
            ' total.
            dt = CLS_IMSS.GetDetalleBimestralByTrabajador(_CLAVE_TRABAJADOR, _bimestre, _anio)
            dgBimestral.DataSource = dt

            For Each row In dt.Rows
                ' Rows whose trimmed clave_concepto is any of these six codes are left out of the
                ' sum; every comparison is evaluated because And does not short-circuit.
                If ((row("clave_concepto").trim <> "DIAS") And (row("clave_concepto").trim <> "DVIG") And (row("clave_concepto").trim <> "DVAC") And (row("clave_concepto").trim <> "DAUS") And (row("clave_concepto").trim <> "DINCAP") And (row("clave_concepto").trim <> "DPEND")) Then
                    ' A DBNull total counts as 0, so totals 100.5, DBNull and 20 on included rows
                    ' give 120.5.
                    total += IIf(Not IsDBNull(row("total")), row("total"), 0)
                End If
            Next

            ' Uses the same pattern as the grid column, so 1234.5 shows as 1,234.50 with the
            ' current culture's separators.
            txtTotal.Text = Format(total, "##,##0.00")

        Catch ex As Exception
            ' Any failure, such as a DBNull concept code reaching Trim, ends the loop and shows
            ' the message; the grid may already be bound while txtTotal stays unchanged.
            MessageBox.Show("SetDetalleBimestral_ : " & ex.Message)
        End Try

    End Sub

    '----------------------------------------------------
    ' Fecha:            Viernes 30/Enero/2003
    ' Descripción:      Crea las nuevas columnas TextBox 
    '                   para el DataGrid.
    '----------------------------------------------------
    Private Sub SetTableStyle_()
        Dim col As New DataGridTextBoxColumn
        Try
            ' Relies on a table style already existing at index 0; if there is none, the exception
            ' lands in the Catch and no columns are added.
            Dim dgts As DataGridTableStyle = dgBimestral.TableStyles(0)

            '----------------
            ' Crea la columna CLAVE_CONCEPTO
            '----------------
            col = New DataGridTextBoxColumn()
            col.MappingName = "CLAVE_CONCEPTO"
            col.HeaderText = "Clave"
            col.Alignment = HorizontalAlignment.Left
            col.Width = 60
            col.NullText = ""
            dgts.GridColumnStyles.Add(col)

            '----------------
            ' Crea la columna DESCRIPCION
            '----------------
            col = New DataGridTextBoxColumn()
            col.MappingName = "descripcion"
            col.HeaderText = "Concepto"
            col.Alignment = HorizontalAlignment.Left
            col.NullText = ""
            col.Width = 310
            dgts.GridColumnStyles.Add(col)

            '----------------
            ' Crea la columna TOTAL
            '----------------
            col = New DataGridTextBoxColumn()
            col.MappingName = "total"
            ' With _bimestre = 3 the header reads "Bimestre 3".
            col.HeaderText = "Bimestre " & _bimestre.ToString
            col.Alignment = HorizontalAlignment.Right
            col.Width = 90
            col.NullText = ""
            col.Format = "##,##0.00"
            dgts.GridColumnStyles.Add(col)

            '----------------
            ' Indica que todas las columnas son de solo lectura
            '----------------
            dgts.ReadOnly = True

            '----------------
            ' Quitar el encabezado de las columnas
            '----------------
            dgts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub
#End Region ' Carga del DataGrid -----------------------------------

#Region "Rutinas"

    Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus, txtNombre.GotFocus, txtTotal.GotFocus, dgBimestral.GotFocus
        ' Any of these four controls passes focus straight to the cancel button, so the fields
        ' cannot be typed into.
        btnCancelar.Focus()
    End Sub

#End Region ' Rutinas --------------------------------------------

#End Region ' Rutinas --------------------------------------------
End Class
End Namespace
