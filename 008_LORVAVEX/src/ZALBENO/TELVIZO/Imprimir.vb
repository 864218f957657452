' Windows form that picks one of four Crystal Reports, fills that report's parameters from the
' form's controls, logs it on through CR_VISOR and shows it in a modal viewer. On load it fetches
' a product lookup table into a dataset, which the label-key help reads when F4 or a double-click
' is used on txtClaveEtiqueta. Changing the report choice enables only the controls that report
' reads. Each report and viewer is disposed once the viewer closes.
Option Strict Off
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.PROCNASA.DataAccess
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Namespace ZALBENO.TELVIZO
Public Class Imprimir

    ''' <summary>
    ''' Holds the "CATEGORIAS" table that ayudaEtiquetas_ looks up by name, so GetEtiquetas_ must
    ''' have filled it first.
    ''' </summary>
    Dim dsTABLAS As New DataSet

    Private Sub Imprimir_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetEtiquetas_()

        ' Setting the index raises cmbReporte_SelectedIndexChanged, which leaves only the controls
        ' used by the first report enabled.
        cmbReporte.SelectedIndex = 0
        cmbtiporeporte.SelectedIndex = 1
    End Sub
    ''' <summary>
    ''' Chooses the report by cmbReporte.SelectedIndex: 0 takes the type text, 1 and 2 take the
    ''' date, and 3 takes the key and the DEL/AL range as trimmed text. Any other index opens the
    ''' viewer with no report source.
    ''' </summary>
    Private Sub Reporte()
        Dim CR As CR_VISOR = Nothing
        Dim CRL As LORVAVEX.StatusAlmacen = Nothing
        Dim CRC As LORVAVEX.CONFRONTADias = Nothing
        Dim CRS As ReportDocument = Nothing
        Try
            CR = New CR_VISOR()

            If cmbReporte.SelectedIndex = 0 Then
                CRL = New LORVAVEX.StatusAlmacen()
                CRL.SetParameterValue("@TIPO", cmbtiporeporte.Text.Trim)
                CR.ReporteLogon(CRL)
                CR.crvVisor.ReportSource = CRL
            ElseIf cmbReporte.SelectedIndex = 1 Then
                CRC = New LORVAVEX.CONFRONTADias()
                CRC.SetParameterValue("@FECHA", dtpFecha.Value)
                CR.ReporteLogon(CRC)
                CR.crvVisor.ReportSource = CRC
            ElseIf cmbReporte.SelectedIndex = 2 Then
                Dim SB As New LORVAVEX.SalidasBar()
                ' The base-typed CRS keeps a reference so the Finally block can dispose the report
                ' for indexes 2 and 3.
                CRS = SB
                SB.SetParameterValue("@FECHA", dtpFecha.Value)
                CR.ReporteLogon(SB)
                CR.crvVisor.ReportSource = SB

            ElseIf cmbReporte.SelectedIndex = 3 Then
                Dim SB As New LORVAVEX.RPT_Etiquetas_RANGO()
                CRS = SB
                SB.SetParameterValue("@CLAVE", txtClaveEtiqueta.Text.Trim)
                SB.SetParameterValue("@DEL", txtDel.Text.Trim)
                SB.SetParameterValue("@AL", txtAl.Text.Trim)
                CR.ReporteLogon(SB)
                CR.crvVisor.ReportSource = SB
            End If
            ' ShowDialog blocks until the viewer closes, so the disposal below runs only after the
            ' user is done.
            CR.ShowDialog()

        Catch exc As Exception
            MessageBox.Show(" : " & exc.Message)

        Finally
            ' Re-reads the selected index to decide which report variable to dispose, matching the
            ' branch taken above.
            If cmbReporte.SelectedIndex = 0 Then
                If CRL IsNot Nothing Then CRL.Dispose()
            ElseIf cmbReporte.SelectedIndex = 1 Then
                If CRC IsNot Nothing Then CRC.Dispose()
            ElseIf CRS IsNot Nothing Then
                CRS.Dispose()
            End If

            If CR IsNot Nothing Then CR.Dispose()
        End Try
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' The form stays disabled while the report is built and the viewer is open.
            Me.Enabled = False
            Reporte()
            Me.Enabled = True
        Catch exc As Exception
            MessageBox.Show(" : " & exc.Message)
        End Try
    End Sub

    Private Sub cmbReporte_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbReporte.SelectedIndexChanged
        If cmbReporte.SelectedIndex = 0 Then
            cmbtiporeporte.Enabled = True
            dtpFecha.Enabled = False
            txtClaveEtiqueta.Enabled = False
            txtDel.Enabled = False
            txtAl.Enabled = False
        ElseIf cmbReporte.SelectedIndex = 1 Or cmbReporte.SelectedIndex = 2 Then
            cmbtiporeporte.Enabled = False
            dtpFecha.Enabled = True
            txtClaveEtiqueta.Enabled = False
            txtDel.Enabled = False
            txtAl.Enabled = False
        ElseIf cmbReporte.SelectedIndex = 3 Then
            cmbtiporeporte.Enabled = False
            dtpFecha.Enabled = False
            txtClaveEtiqueta.Enabled = True
            txtDel.Enabled = True
            txtAl.Enabled = True
        End If
    End Sub


    Private Sub ayudaEtiquetas_()
        Try
            Dim row As DataRow
            row = ayudaF4x_(dsTABLAS.Tables("CATEGORIAS"), txtClaveEtiqueta.Text, "Ayuda Etiqueta", "ClaveProducto", "Clave", "NOMBRE", "Nombre", "", "", "", "")
            If row IsNot Nothing Then
                ' A returned row puts its trimmed ClaveProducto into the box. When nothing is
                ' returned, the text is left as it was.
                txtClaveEtiqueta.Text = Trim(row("ClaveProducto"))
            End If
        Catch exc As Exception
            MessageBox.Show("ayudaCategorias_ : " & exc.Message)
        End Try
    End Sub

    Private Sub GetEtiquetas_()
        Try
            Dim dsTable As DataTable
            Dim Sql As String
            ' NOMBRE joins Producto, a tab, Capacidad as nvarchar(10) and UMedida. For example,
            ' "X", 750 and "ML" give "X", a tab, then "750ML". Only rows with NUM_DOC > 0 are
            ' included.
            Sql = "select ClaveProducto,(Producto + '" & vbTab & "' + CONVERT(nvarchar(10),Capacidad) + UMedida) AS NOMBRE from dbENC28 WHERE NUM_DOC > 0"
            dsTable = SqlHelper.ExecuteDatatable(Sql, gCONFIG.CONN_STRING_BOOK)
            dsTable.TableName = "CATEGORIAS"
            dsTABLAS.Tables.Add(dsTable)
        Catch exc As Exception
            MessageBox.Show("GetCategorias_ : " & exc.Message)
        End Try
    End Sub

    Private Sub txtClaveEtiqueta_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveEtiqueta.KeyDown
        If e.KeyCode = Keys.F4 Then
            ayudaEtiquetas_()
        End If
    End Sub

    Private Sub txtClaveEtiqueta_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveEtiqueta.DoubleClick
        ayudaEtiquetas_()
    End Sub

    Private Sub txtClaveEtiqueta_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveEtiqueta.GotFocus
        ' The status bar shows the F4 hint while the key box has focus and is cleared when focus
        ' leaves.
        sbpMensaje.Text = "Ayuda Clave Etiqueta <F4>"
    End Sub

    Private Sub txtClaveEtiqueta_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveEtiqueta.LostFocus
        sbpMensaje.Text = ""
    End Sub
End Class
End Namespace
