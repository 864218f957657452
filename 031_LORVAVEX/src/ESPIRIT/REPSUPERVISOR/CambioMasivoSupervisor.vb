' Lets the user move every subordinate of one supervisor (DEL) to another supervisor (AL),
' matching rows by CLAVE_JEFE. On load, the supervisor list is read into dsTABLAS, and both text
' boxes open an F4 or double-click lookup on it. Accept runs Reporte, which checks both keys
' against dbRELOJ_USERS on a fresh connection. It then rewrites CLAVE_JEFE in dbRELOJ_USERS and
' dbRELOJ_KARDEX, reusing one command whose parameters accumulate along the way.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Namespace ESPIRIT.REPSUPERVISOR
Public Class CambioMasivoSupervisor

    ''' <summary>
    ''' Holds only the SUPERVISORES table, filled once at load and read by both lookups.
    ''' </summary>
    Dim dsTABLAS As New DataSet
    ''' <summary>
    ''' Created anew on each Reporte call and disposed in its Finally block.
    ''' </summary>
    Dim conn As SqlConnection
    Dim cmd As SqlCommand
    ''' <summary>
    ''' Receives the validation scalar; it is Nothing when no supervisor row matches.
    ''' </summary>
    Dim var As String


    Private Sub CambioMasivoSupervisor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        GetSupervisores_()

    End Sub

    Private Sub txtDel_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDel.GotFocus

        sbpMensaje.Text = "<F4> Ayuda Supervisores"

    End Sub

    Private Sub txtDel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDel.LostFocus

        sbpMensaje.Text = ""

    End Sub

    Private Sub txtAl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAl.GotFocus

        sbpMensaje.Text = "<F4> Ayuda Supervisores"

    End Sub

    Private Sub txtAl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAl.LostFocus

        sbpMensaje.Text = ""

    End Sub

    ''' <summary>
    ''' Supervisors are users flagged supervisor = 1; NOMBRE joins three trimmed name columns with
    ''' single spaces, so a blank column leaves a doubled space.
    ''' </summary>
    Private Sub GetSupervisores_()
        Try
            Dim strQuery As String
            ''TRAEMOS LOS SUPERVISORES
            strQuery = "select R.CLAVE_TRABAJADOR,(RTRIM(T.txt91)+' '+RTRIM(T.txt92)+' '+RTRIM(T.txt93))as NOMBRE " & _
                                "from dbRELOJ_USERS R inner join dbENC77 T on R.CLAVE_TRABAJADOR = T.cve107 where supervisor = 1"
            Dim dtSupervisores As DataTable
            dtSupervisores = SqlHelper.ExecuteDatatable(strQuery, gCONFIG.CONN_STRING_BOOK)
            dtSupervisores.TableName = "SUPERVISORES"
            ' Adding a second table named SUPERVISORES would fail, so this must run only once, at
            ' load.
            dsTABLAS.Tables.Add(dtSupervisores)
        Catch ex As Exception
            MessageBox.Show("GetSupervisores_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The lookup starts from the box's current text; if it returns no row, the box keeps what was
    ''' typed.
    ''' </summary>
    Private Sub ayudaSupervisoresDEL_()

        Dim dRow As DataRow

        Try

            ''AYUDA F4 CON DATOS DE SUPERVISORES
            dRow = ayudaF4x_(dsTABLAS.Tables("SUPERVISORES"), txtDel.Text, "Ayuda Supervisores", _
                            "CLAVE_TRABAJADOR", "Clave", "NOMBRE", "Nombre", "", "", "", "")

            If dRow IsNot Nothing Then

                txtDel.Text = Trim(dRow.Item("CLAVE_TRABAJADOR"))

            End If

        Catch ex As Exception

            MessageBox.Show("ayudaSupervisoresDEL_ : " & ex.Message)

        End Try

    End Sub

    Private Sub ayudaSupervisoresAL_()

        Dim dRow As DataRow

        Try

            ''AYUDA F4 CON DATOS DE SUPERVISORES
            dRow = ayudaF4x_(dsTABLAS.Tables("SUPERVISORES"), txtAl.Text, "Ayuda Supervisores", _
                            "CLAVE_TRABAJADOR", "Clave", "NOMBRE", "Nombre", "", "", "", "")

            If dRow IsNot Nothing Then

                txtAl.Text = Trim(dRow.Item("CLAVE_TRABAJADOR"))

            End If

        Catch ex As Exception

            MessageBox.Show("ayudaSupervisoresAL_ : " & ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Double-click and F4 open the same lookup, so both entry paths behave alike.
    ''' </summary>
    Private Sub txtDel_DoubleClick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtDel.DoubleClick

        ayudaSupervisoresDEL_()


    End Sub

    Private Sub txtAl_DoubleClick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtAl.DoubleClick

        ayudaSupervisoresAL_()


    End Sub

    Private Sub txtDel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDel.KeyDown

        If e.KeyCode = Keys.F4 Then
            ayudaSupervisoresDEL_()
        End If

    End Sub

    Private Sub txtAl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAl.KeyDown

        If e.KeyCode = Keys.F4 Then
            ayudaSupervisoresAL_()

        End If

    End Sub


    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ''Llamamos al reporte
        Try
            ' Disabling the form blocks repeat clicks while the updates run; Reporte handles its
            ' own errors, so the form is re-enabled afterwards.
            Me.Enabled = False
            Reporte()
            Me.Enabled = True
        Catch ex As Exception
            MessageBox.Show(" : " & ex.Message)
        End Try

    End Sub

    Private Sub Reporte()
        Try

            ''Validaciones para que este en la lista de supervisores
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand()
            cmd.Connection = conn
            cmd.CommandTimeout = 500
            cmd.CommandType = CommandType.Text

            cmd.CommandText = "select CLAVE_TRABAJADOR from dbRELOJ_USERS " & _
                        "where supervisor = 1 and CLAVE_TRABAJADOR = @DEL "
            ' @DEL stays on the command for the later UPDATE statements, so it must be added
            ' before them.
            cmd.Parameters.AddWithValue("@DEL", txtDel.Text.Trim())

            var = cmd.ExecuteScalar

            ' An empty or unknown key, or a user who is not a supervisor, stops the process here
            ' before any update.
            If var Is Nothing Then

                MessageBox.Show("Supervisor NO valido campo (DEL)", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' The yellow marking is not cleared anywhere in this form.
                txtDel.BackColor = Color.Yellow
                txtDel.Focus()

            Else

                cmd.CommandText = "select CLAVE_TRABAJADOR from dbRELOJ_USERS " & _
                        "where supervisor = 1 and CLAVE_TRABAJADOR = @AL "
                ' From here the command carries both @DEL and @AL, which the UPDATE text below
                ' relies on.
                cmd.Parameters.AddWithValue("@AL", txtAl.Text.Trim())

                var = cmd.ExecuteScalar

                If var Is Nothing Then

                    MessageBox.Show("Supervisor NO valido campo (AL)", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtAl.BackColor = Color.Yellow
                    txtAl.Focus()

                Else

                    ' Example: with DEL 100 and AL 200, every user whose CLAVE_JEFE is 100 gets
                    ' 200; if DEL equals AL, the values stay the same.
                    cmd.CommandText = "UPDATE dbRELOJ_USERS SET CLAVE_JEFE = @AL " & _
                                      "WHERE CLAVE_JEFE = @DEL "

                    ' The row count is not read, so the success message appears even when no rows
                    ' matched.
                    cmd.ExecuteScalar()


                    ''Solo para que se refleje en los actuales
                    cmd.CommandText = "UPDATE dbRELOJ_KARDEX SET CLAVE_JEFE = @AL " & _
                                  "WHERE CLAVE_JEFE = @DEL "

                    cmd.ExecuteScalar()

                    MessageBox.Show("Supervisor Asignado Correctamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If

            End If

        Catch ex As Exception
            MessageBox.Show(" : " & ex.Message)
        Finally
            ' Runs on every path, including a failed validation, so the connection never outlives
            ' the call.
            If conn IsNot Nothing Then
                conn.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Disposing the form closes it without changing any data.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ''Cancelar
        Me.Dispose(True)


    End Sub
End Class
End Namespace
