' Holds one staffing row: branch, department and position keys plus eleven integer fields for the
' levels 50 to 100 in steps of 5, sent to stored procedures as @porc50 through @porc100. Insert,
' InsertRegistro and UpdateRegistro read whatever state was set beforehand. Insert sends
' department and position only, while InsertRegistro and UpdateRegistro also send the branch key
' and MOD_GLOBAL.gUSUARIO.Iniciales. Deletes go either by the Id field or by an explicit argument.
' Each call opens and closes its own connection, and errors are shown in a message box and
' swallowed.
Option Explicit On
Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Namespace CAP_ALLETIX
Public Class CLS_STAFFING
    Private _ID As Integer
    ''' <summary>
    ''' The three keys start as empty strings rather than Nothing, so an unset key still goes to the
    ''' procedure as an empty string.
    ''' </summary>
    Private _CLAVE_SUCURSAL As String = ""
    Private _CLAVE_DEPTO As String = ""
    Private _CLAVE_PUESTO As String = ""
    ''' <summary>
    ''' The eleven public Ocupacion fields start at 0, so any level not set is sent to the procedure
    ''' as 0.
    ''' </summary>
    Public Ocupacion50 As Integer = 0
    Public Ocupacion55 As Integer = 0
    Public Ocupacion60 As Integer = 0
    Public Ocupacion65 As Integer = 0
    Public Ocupacion70 As Integer = 0
    Public Ocupacion75 As Integer = 0
    Public Ocupacion80 As Integer = 0
    Public Ocupacion85 As Integer = 0
    Public Ocupacion90 As Integer = 0
    Public Ocupacion95 As Integer = 0
    Public Ocupacion100 As Integer = 0
    ''' <summary>
    ''' Typed Object but backed by an Integer field, so the setter converts on assignment: a Double
    ''' 2.5 is rounded to 2 and a non-numeric string throws InvalidCastException.
    ''' </summary>
    Property Id As Object
        Get
            Return _ID
        End Get
        Set(value As Object)
            _ID = value
        End Set
    End Property
    Property ClaveSucursal As String
        Get
            Return _CLAVE_SUCURSAL
        End Get
        Set(value As String)
            _CLAVE_SUCURSAL = value
        End Set
    End Property
    Property ClaveDepartamento As String
        Get
            Return _CLAVE_DEPTO
        End Get
        Set(value As String)
            _CLAVE_DEPTO = value
        End Set
    End Property
    Property ClavePuesto As String
        Get
            Return _CLAVE_PUESTO
        End Get
        Set(value As String)
            _CLAVE_PUESTO = value
        End Set
    End Property
    ''' <summary>
    ''' Sends department, position and all eleven levels, but not the branch key or the user, unlike
    ''' InsertRegistro.
    ''' </summary>
    Public Sub Insert()
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()

            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            ' The procedure name here ends in a space, unlike the other names in this class.
            loComandoSQL.CommandText = "sp_CAP_AddRegistroStaffing_ "
            loComandoSQL.Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO)
            loComandoSQL.Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO)
            loComandoSQL.Parameters.Add("@porc50", Ocupacion50)
            loComandoSQL.Parameters.Add("@porc55", Ocupacion55)
            loComandoSQL.Parameters.Add("@porc60", Ocupacion60)
            loComandoSQL.Parameters.Add("@porc65", Ocupacion65)
            loComandoSQL.Parameters.Add("@porc70", Ocupacion70)
            loComandoSQL.Parameters.Add("@porc75", Ocupacion75)
            loComandoSQL.Parameters.Add("@porc80", Ocupacion80)
            loComandoSQL.Parameters.Add("@porc85", Ocupacion85)
            loComandoSQL.Parameters.Add("@porc90", Ocupacion90)
            loComandoSQL.Parameters.Add("@porc95", Ocupacion95)
            loComandoSQL.Parameters.Add("@porc100", Ocupacion100)
            Dim res As Integer = loComandoSQL.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.Insert : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by the _ID field, so Id must be set first; an unset Id sends 0. DeleteRegistro takes
    ''' the id as an argument instead.
    ''' </summary>
    Public Sub Delete()
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CAP_DeleteRegistroStaffing_"
            loComandoSQL.Parameters.Add("@ID_STAFFING", _ID)
            Dim res As Integer = loComandoSQL.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.Delete : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Returns every row of sp_GRL_GetStaffing_ as a new DataTable, or Nothing when the query
    ''' fails.
    ''' </summary>
    Public Shared Function GetStaffing() As DataTable
        Dim dt As New DataTable
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim da As SqlDataAdapter
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_GRL_GetStaffing_"
            da = New SqlDataAdapter(loComandoSQL)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetStaffing : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Function
    Public Function InsertRegistro() As Integer
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim res As Integer
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CAP_InsertStaffingRegistro_"
            loComandoSQL.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
            loComandoSQL.Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO)
            loComandoSQL.Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO)
            loComandoSQL.Parameters.Add("@porc50", Ocupacion50)
            loComandoSQL.Parameters.Add("@porc55", Ocupacion55)
            loComandoSQL.Parameters.Add("@porc60", Ocupacion60)
            loComandoSQL.Parameters.Add("@porc65", Ocupacion65)
            loComandoSQL.Parameters.Add("@porc70", Ocupacion70)
            loComandoSQL.Parameters.Add("@porc75", Ocupacion75)
            loComandoSQL.Parameters.Add("@porc80", Ocupacion80)
            loComandoSQL.Parameters.Add("@porc85", Ocupacion85)
            loComandoSQL.Parameters.Add("@porc90", Ocupacion90)
            loComandoSQL.Parameters.Add("@porc95", Ocupacion95)
            loComandoSQL.Parameters.Add("@porc100", Ocupacion100)
            loComandoSQL.Parameters.Add("@USUARIO", MOD_GLOBAL.gUSUARIO.Iniciales)
            ' ExecuteNonQuery reports rows affected, or -1 when the procedure turns row counts
            ' off. On an exception the function falls through and returns 0.
            res = loComandoSQL.ExecuteNonQuery()
            Return res
        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.InsertRegistro : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Sends the same values as InsertRegistro. The only identifying values it passes are the three
    ''' keys, so those must match the row meant to be updated.
    ''' </summary>
    Public Function UpdateRegistro() As Integer
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim res As Integer
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CAP_UpdateStaffingRegistro_"
            loComandoSQL.Parameters.Add("@CLAVE_SUCURSAL", _CLAVE_SUCURSAL)
            loComandoSQL.Parameters.Add("@CLAVE_DEPTO", _CLAVE_DEPTO)
            loComandoSQL.Parameters.Add("@CLAVE_PUESTO", _CLAVE_PUESTO)
            loComandoSQL.Parameters.Add("@porc50", Ocupacion50)
            loComandoSQL.Parameters.Add("@porc55", Ocupacion55)
            loComandoSQL.Parameters.Add("@porc60", Ocupacion60)
            loComandoSQL.Parameters.Add("@porc65", Ocupacion65)
            loComandoSQL.Parameters.Add("@porc70", Ocupacion70)
            loComandoSQL.Parameters.Add("@porc75", Ocupacion75)
            loComandoSQL.Parameters.Add("@porc80", Ocupacion80)
            loComandoSQL.Parameters.Add("@porc85", Ocupacion85)
            loComandoSQL.Parameters.Add("@porc90", Ocupacion90)
            loComandoSQL.Parameters.Add("@porc95", Ocupacion95)
            loComandoSQL.Parameters.Add("@porc100", Ocupacion100)
            loComandoSQL.Parameters.Add("@USUARIO", MOD_GLOBAL.gUSUARIO.Iniciales)
            res = loComandoSQL.ExecuteNonQuery()
            Return res
        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.UpdateRegistro : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Function
    Public Sub DeleteRegistro(IdRegistro As Double)
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CAP_DeleteStaffingRegistro_"
            loComandoSQL.Parameters.Add("@ID_STAFFING", IdRegistro)
            Dim res As Integer = loComandoSQL.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CLS_STAFFING.DeleteRegistro : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Sub
End Class
End Namespace
