' Loads worker net-salary rows from the first sheet of an Excel 97-2003 workbook into an in-memory
' table, shows them in a grid, and then passes each row to CLS_NETOS for the operation chosen in
' cmbOperacion. Choosing a file triggers Cargar_Datos, which rebuilds the shared DataTable dt and
' enables BtnAfectar only when at least one row was read. BtnAfectar_Click then walks dt in load
' order, so a load must come first. Both phases drive the progress bar and, on failure, show the
' row counter they had reached in Label5.
Imports System.Data.SqlClient
Imports System.Math
Namespace ESPIRIT.CALCULO
Public Class NC590011
    Inherits System.Windows.Forms.Form
    Dim lContinua As Boolean = True
    ''' <summary>
    ''' Company key supplied by the caller; BtnAfectar_Click trims it for its first CLS_NETOS call,
    ''' so it must be assigned before that button is pressed.
    ''' </summary>
    Private _CveEmpresa As String
    Property CveEmpresa As String
        Set(ByVal value As String)
            _CveEmpresa = value
        End Set
        Get
            Return _CveEmpresa
        End Get
    End Property


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub NC590011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Selecting index 0 means Operacion receives a real index even if the user never touches
        ' the combo.
        Me.cmbOperacion.SelectedIndex = 0
        lblcargando.Visible = False
        Label5.Visible = False
        Me.pBar.Visible = False
        ' Affecting stays disabled until Cargar_Datos has read at least one row.
        Me.BtnAfectar.Enabled = False
    End Sub

    Private Sub NC590011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Enter moves focus to the next control in tab order, the same way Tab does.
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
            Exit Sub
        End If

    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub

    Private Sub btnSelArchivo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelArchivo.Click

        OFDialog.Filter = "XLS Files (*.xls)|*.xls"
        OFDialog.FilterIndex = 1
        OFDialog.RestoreDirectory = True
        ' The load runs even if the dialog is cancelled; it then reuses whatever path is already
        ' in txtRutaArchivo.
        If OFDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtRutaArchivo.Text = OFDialog.FileName
        End If

        lblcargando.Text = "Cargando ..."
        Cargar_Datos()

    End Sub

    ''' <summary>
    ''' Shared by Cargar_Datos, which refills it, and BtnAfectar_Click, which reads it; it keeps its
    ''' rows until the next load.
    ''' </summary>
    Dim dt As New DataTable("Resultado")
    Dim TableStyle1 As New DataGridTableStyle
    Dim mNETOS As CLS_NETOS
    Private Sub Cargar_Datos()

        Dim contador As Integer
        Dim oDset As DataSet
        Dim myData As OleDb.OleDbDataAdapter
        ' CTASQLServer no se usa; CLS_CapaDeDatos (057) no es de este programa.
        'Dim CTASQLServer As New LORVAVEX.CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")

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

        ' Without a path nothing is read, and the grid and button keep their previous state.
        If txtRutaArchivo.Text = "" Then Exit Sub
        Try

            lblcargando.Visible = True
            Me.pBar.Visible = True
            Application.DoEvents()
            ' Both rows and columns are cleared so that every load starts from the same six-column
            ' schema.
            dt.Clear()
            dt.Columns.Clear()
            dt.Columns.Add("id", GetType(Integer))
            dt.Columns.Add("CVEEMPRESA", GetType(String))
            dt.Columns.Add("CLAVE_TRABAJADOR", GetType(String))
            dt.Columns.Add("SUELDO_NETO", GetType(Double))
            dt.Columns.Add("OTRAS_PERCEPCIONES", GetType(Double))
            dt.Columns.Add("OTRAS_DEDUCCIONES", GetType(Double))
            ' The Jet 4.0 provider with Excel 8.0 reads the .xls format, which matches the dialog
            ' filter.
            Dim oledbconn As New OleDb.OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0; data source=" & txtRutaArchivo.Text.Trim() & "; Extended Properties=Excel 8.0;")
            ' The sheet must be named Hoja1. Rows with an empty CVEEMPRESA cell are filtered out
            ' by the query, so blank trailing lines do not become records.
            myData = New OleDb.OleDbDataAdapter("select * from [Hoja1$] WHERE CVEEMPRESA is not NULL", oledbconn)
            oDset = New DataSet
            myData.Fill(oDset, "Excel")
            oledbconn.Close()

            Me.pBar.Value = 0
            Me.pBar.Maximum = oDset.Tables("Excel").Rows.Count
            Dim Fr As DataRow
            Dim f As DataRow
            contador = 0
            ' Columns are taken by position, not by header, so the first five sheet columns must
            ' be company, worker, net salary, other earnings and other deductions, in that order.
            ' The id numbers rows from 1; for example, the third data row gets id 3.
            For Each Fr In oDset.Tables("Excel").Rows
                contador = contador + 1
                f = dt.NewRow
                f.Item("id") = contador
                f.Item("CVEEMPRESA") = Fr.Item(0)
                f.Item("CLAVE_TRABAJADOR") = Fr.Item(1)
                f.Item("SUELDO_NETO") = Fr.Item(2)
                f.Item("OTRAS_PERCEPCIONES") = Fr.Item(3)
                f.Item("OTRAS_DEDUCCIONES") = Fr.Item(4)
                dt.Rows.Add(f)
                Me.pBar.PerformStep()
                Application.DoEvents()
            Next


            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Me.DataGrid1.DataSource = dt
                BtnAfectar.Enabled = True
                Me.Label4.Text = "Registros : " & Format(dt.Rows.Count, "#,##0")
            Else
                Me.DataGrid1.DataSource = Nothing
                BtnAfectar.Enabled = False
                Me.Label4.Text = "Registros : 0"
            End If

            Me.lblcargando.Visible = False
            Me.pBar.Visible = False
            Application.DoEvents()
            MessageBox.Show("Carga Terminada", "", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            BtnAfectar.Enabled = False
            Label5.Visible = True
            ' contador holds the number of rows started, so 0 means the failure came before the
            ' loop, for example a missing file or sheet.
            Label5.Text = "Error Linea : " & contador
            MessageBox.Show("ERROR: Proceso Abortado", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

    End Sub

    Private Sub BtnAfectar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAfectar.Click

        Dim Fr As DataRow

        ' One instance serves the whole run and is reused for each row by overwriting all of its
        ' properties.
        Dim mNETOS As New CLS_NETOS
        Dim numero_reg As Integer


        lblcargando.Text = "Afectando ..."
        Me.lblcargando.Visible = True
        Me.pBar.Visible = True
        Me.pBar.Value = 0
        Me.pBar.Maximum = dt.Rows.Count
        Try


            ' Before any rows are sent, one call is made with the form's company key, a blank
            ' worker key and zero amounts; each row then follows with its own values.
            With mNETOS
                .Operacion = cmbOperacion.SelectedIndex
                .CveEmpresa = _CveEmpresa.Trim
                .ClaveTrabajador = ""
                .ImporteNeto = 0
                .OtrasPercepciones = 0
                .OtrasDeducciones = 0
                .ActualizaCargaMasivaSueldoNeto()
            End With
            For Each Fr In dt.Rows
                With mNETOS
                    numero_reg = CInt(Fr.Item("id"))
                    Me.lblcargando.Text = "Afectando Registro : " & Format(numero_reg, "#,##0")
                    Me.pBar.PerformStep()
                    Application.DoEvents()

                    .Operacion = cmbOperacion.SelectedIndex
                    ' DBNull cells become an empty string or 0. For example, a row with a blank
                    ' OTRAS_DEDUCCIONES cell is sent with OtrasDeducciones = 0.
                    .CveEmpresa = CStr(IIf(Not IsDBNull(Fr.Item("CVEEMPRESA")), Fr.Item("CVEEMPRESA"), ""))
                    .ClaveTrabajador = CStr(IIf(Not IsDBNull(Fr.Item("CLAVE_TRABAJADOR")), Fr.Item("CLAVE_TRABAJADOR"), ""))
                    .ImporteNeto = CDbl(IIf(Not IsDBNull(Fr.Item("SUELDO_NETO")), Fr.Item("SUELDO_NETO"), 0))
                    .OtrasPercepciones = CDbl(IIf(Not IsDBNull(Fr.Item("OTRAS_PERCEPCIONES")), Fr.Item("OTRAS_PERCEPCIONES"), 0))
                    .OtrasDeducciones = CDbl(IIf(Not IsDBNull(Fr.Item("OTRAS_DEDUCCIONES")), Fr.Item("OTRAS_DEDUCCIONES"), 0))
                    .ActualizaCargaMasivaSueldoNeto()
                End With
            Next

        Catch ex As Exception
            Label5.Visible = True
            Label5.Text = "Error Linea : " & numero_reg
            MessageBox.Show("ERROR: Proceso Abortado", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        Label5.Visible = False
        Me.lblcargando.Visible = False
        Me.pBar.Visible = False
        MessageBox.Show("Afectacion Terminada", "", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Only the grid, the path and the counter are reset. dt keeps its rows, but with BtnAfectar
    ''' disabled they cannot be affected until a new load.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.DataGrid1.DataSource = Nothing
        txtRutaArchivo.Text = ""
        BtnAfectar.Enabled = False
        Me.Label4.Text = "Registros : 0"
    End Sub
End Class
End Namespace
