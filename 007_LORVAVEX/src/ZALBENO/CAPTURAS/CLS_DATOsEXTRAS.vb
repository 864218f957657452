' Loads a worker's extra-data rows for one company into a shared table and later writes the
' caller's edits back through the same adapter. LoadDatosExtras sets the adapter's commands and
' replaces the table, so it must run before SaveDatosExtras. LoadDatosExtras2 fills the same table
' from a stored procedure. Errors show a message box instead of being raised.
Imports System
Imports LORVAVEX.ZALBENO.CONFIG
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.WEB
Imports System.Data.SqlClient

Namespace ZALBENO.CAPTURAS
Public Class CLS_DATOsEXTRAS

    Private _CLAVE_TRABAJADOR As String = ""

    Private conn As SqlConnection
    Private cmd As SqlCommand
    ''' <summary>
    ''' SaveDatosExtras saves whatever this table holds when it is called.
    ''' </summary>
    Private dtDATOS As DataTable = New DataTable
    Private daDATOS As SqlDataAdapter = New SqlDataAdapter

    Public Sub New()

    End Sub

    Public Sub New(ByVal ClaveTrabajador As String)
        _CLAVE_TRABAJADOR = ClaveTrabajador
    End Sub


    Public Function LoadDatosExtras(ByVal ClaveTrabajador As String, ByVal ClaveEmpresa As String) As DataTable
        Try
            conn = New SqlConnection(gCONFIG.SystemConnectionString)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "SELECT * FROM dbTRABEXTRA WHERE (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR) and (clave_empresa = @CLAVE_EMPRESA)"
            cmd.Parameters.AddWithValue("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            cmd.Parameters.AddWithValue("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            daDATOS.SelectCommand = cmd
            ' The builder derives the insert and update statements from the select's result
            ' schema.
            Dim cb As New SqlCommandBuilder(daDATOS)
            daDATOS.InsertCommand = cb.GetInsertCommand
            daDATOS.UpdateCommand = cb.GetUpdateCommand
            ' Every call starts a fresh table, which SaveDatosExtras later saves.
            dtDATOS = New DataTable
            daDATOS.Fill(dtDATOS)
            Return dtDATOS
        Catch ex As Exception
            ' After this message the function returns Nothing, so callers must check for it.
            MessageBox.Show("CLS_DATOsEXTRAS.LoadDatosExtras : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Function

    Public Function LoadDatosExtras2(ByVal TablaName As String) As DataTable
        Try
            conn = New SqlConnection(gCONFIG.SystemConnectionString)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_tablas_campos_"
            cmd.Parameters.Add("@TABLA", CObj(TablaName.Trim))

            ' Only the select command changes, so insert and update commands from an earlier
            ' LoadDatosExtras call stay in place.
            daDATOS.SelectCommand = cmd


            ' The table is not recreated here, so rows go into whatever dtDATOS already holds.
            daDATOS.Fill(dtDATOS)
            Return dtDATOS
        Catch ex As Exception
            MessageBox.Show("CLS_DATOsEXTRAS.LoadDatosExtras2 : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Function

    Public Sub SaveDatosExtras()
        Try
            ' The adapter opens the closed connection itself and sends only added and changed
            ' rows.
            daDATOS.Update(dtDATOS)
        Catch ex As Exception
            MessageBox.Show("CLS_DATOsEXTRAS.SaveDatosExtras : " & ex.Message)
        End Try
    End Sub


End Class
End Namespace
