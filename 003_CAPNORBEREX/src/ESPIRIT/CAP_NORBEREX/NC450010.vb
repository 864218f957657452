' A form that runs a transfer between two branches, selected by key, through a stored procedure.
' It can also remove an existing transfer. On load it fills a branch catalog table. Both key boxes
' use that table for an F4 or double-click lookup, which writes the chosen key and name back to
' the box and its label. The save button checks that both keys are present. It then passes the
' origin key, the destination key and an add-or-remove flag taken from the combo box to
' TrasnferenciaPatronal, which opens its own connection for each call.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace ESPIRIT.CAP_NORBEREX
Partial Public Class NC450010
    Inherits System.Windows.Forms.Form

    Dim mGENERAL As CLS_GENERAL
    ''' <summary>
    ''' Branch catalog loaded once in SetCatalogosGenerales and read by both lookup routines, so
    ''' lookups depend on the form having loaded first.
    ''' </summary>
    Dim dtEMPRESAS As DataTable
    Dim dtMensajesRecibos As DataTable
    ''' <summary>
    ''' Cleared while a lookup dialog is open and set back to True afterwards.
    ''' </summary>
    Dim lContinua As Boolean = True

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub NC450010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mGENERAL = New CLS_GENERAL()
        ' Index 1 is the default, so unless the user changes it, a save sends flag 0 and takes the
        ' removal path.
        cmbAltas.SelectedIndex = 1

        SetCatalogosGenerales()

        txtClaveCompania.Focus()
    End Sub

    Private Sub NC450010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Turns Enter into Tab so the user can move through the fields with Enter.
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub txtClaveCompania_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClaveCompania.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaCompanias_()
            lContinua = True
        End If
    End Sub

    Private Sub txtClaveCompania_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCompania.DoubleClick
        lContinua = False
        ayudaCompanias_()
        lContinua = True
    End Sub

    Private Sub txtClaveCompania_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaveCompania.GotFocus
        sbpMensaje.Text = "<F4> Ayuda Sucursales"
    End Sub

    Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click
        ' Disabling the form blocks repeat clicks during the procedure call. Errors in
        ' TrasnferenciaPatronal are caught there, so the form is always re-enabled below.
        Me.Enabled = False


        If ValidaCampos() Then

            ' Combo index 0 maps to @ins_del = 1, and any other index maps to 0.
            If cmbAltas.SelectedIndex() = 0 Then

                If TrasnferenciaPatronal(txtClaveCompania.Text.Trim, txtsuc2.Text.Trim, 1) Then
                    MessageBox.Show("Trasnferencia Exitosa", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            Else

                If TrasnferenciaPatronal(txtClaveCompania.Text.Trim, txtsuc2.Text.Trim, 0) Then
                    MessageBox.Show("Trasnferencia Eliminada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            End If


        End If

        Me.Enabled = True


    End Sub

    Private Sub btnCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(False)
    End Sub

    Private Sub SetCatalogosGenerales()
        dtEMPRESAS = CLS_CATALOGOS.GetCatalogoSucursales()
    End Sub

    Private Sub ayudaCompanias_()
        Dim dR As DataRow
        Dim dRs() As DataRow

        Try

            ' Starts the lookup with the current box text. When no row comes back, both the box
            ' and its label keep their old values.
            dR = Funciones.ayudaF4x_(dtEMPRESAS, txtClaveCompania.Text.Trim, "Catalogo Sucursales", _
            "CLAVE_SUCURSAL", "Clave", "nombre_sucursal", "Nombre", "", "", "", "")

            If Not dR Is Nothing Then

                txtClaveCompania.Text = Trim(dR("CLAVE_SUCURSAL"))
                Label5.Text = Trim(dR("nombre_sucursal"))
                txtClaveCompania.Focus()

            End If

        Catch Excep As Exception
            MessageBox.Show("ayudaCompanias_ : " + Excep.Message)
        End Try

    End Sub
    Private Sub ayudaCompanias2_()
        Dim dR As DataRow
        Dim dRs() As DataRow

        Try

            ' Same lookup as the origin box, but the result fills the destination box and Label6.
            dR = Funciones.ayudaF4x_(dtEMPRESAS, txtsuc2.Text.Trim, "Catalogo Sucursales", _
            "CLAVE_SUCURSAL", "Clave", "nombre_sucursal", "Nombre", "", "", "", "")

            If Not dR Is Nothing Then

                txtsuc2.Text = Trim(dR("CLAVE_SUCURSAL"))
                Label6.Text = Trim(dR("nombre_sucursal"))
                txtClaveCompania.Focus()

            End If

        Catch Excep As Exception
            MessageBox.Show("ayudaCompanias2_ : " + Excep.Message)
        End Try

    End Sub
    Function ValidaCampos() As Boolean
        ' The check is made on untrimmed text. A key of " " passes here and then reaches the
        ' procedure as an empty string after Trim.
        If txtClaveCompania.Text = String.Empty Or txtsuc2.Text = String.Empty Then
            MessageBox.Show("Debe capturar la Clave de la Sucursal", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub txtsuc2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtsuc2.DoubleClick
        lContinua = False
        ayudaCompanias2_()
        lContinua = True
    End Sub

    Private Sub txtsuc2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtsuc2.KeyDown
        If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaCompanias2_()
            lContinua = True
        End If
    End Sub


    ''' <summary>
    ''' Returns True once ExecuteNonQuery finishes without an exception, whatever the affected-row
    ''' count is. On any exception it shows the message and returns False.
    ''' </summary>
    Private Function TrasnferenciaPatronal(ByVal Suc1 As String, ByVal Suc2 As String, ByVal Alta As Integer)
        Dim cmd As SqlClient.SqlCommand
        Dim cnn As SqlClient.SqlConnection
        Try
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand

            With cmd
                .Connection = cnn
                ' A timeout of 500 seconds allows for a long-running procedure.
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_TRANS_TransfiereEmpleados_"

                ' The 1 or 0 from btnGrabar_Click selects adding or removing inside the procedure.
                .Parameters.Add("@ins_del", Alta)
                .Parameters.Add("@empresa_o", Suc1)
                .Parameters.Add("@empresa_d", Suc2)


                Dim insert As Integer = cmd.ExecuteNonQuery
                Return True

            End With
        Catch e As Exception
            MessageBox.Show("TrasnferenciaPatronal : " + e.Message)
            Return False

        Finally
            ' Runs on both success and failure. If the connection could not be created, cnn and
            ' cmd are Nothing and these calls are skipped.
            If Not cnn Is Nothing Then cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not cnn Is Nothing Then cnn.Dispose()
        End Try


    End Function
End Class

End Namespace
