' Stores and reads groups of vouchers in the system database: one header row in
' eFact_GruposComprobantes and one detail row per UUID in eFact_GruposComprobantesDet. Each public
' method opens its own SqlConnection from ConnectionString and closes it before returning, and no
' transaction spans two calls. InsertGrupo writes the header, takes its new identity and passes
' the same open connection to InsertUUIDs; AddUUIDs uses that helper for a group that already
' exists. GetUUIDs reads one group, and GetUUIDsPorGrupo reads every group of a Guardata project.
Imports System.Data.SqlClient

Namespace DataLayer
    ''' <summary>
    ''' Grupos de comprobantes: un grupo (eFact_GruposComprobantes) con nombre, descripción y proyecto Guardata,
    ''' y los UUID de los comprobantes que reúne (eFact_GruposComprobantesDet), en la base del sistema.
    ''' </summary>
    Public Class CLS_GruposComprobantesDAL

        ''' <summary>
        ''' Taken from the global configuration when the object is built; set it before calling any
        ''' method to work on another database.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>True si existe el grupo.</summary>
        Public Function ExisteGrupo(ByVal IdGrupo As Integer) As Boolean
            Using Conexion As New SqlConnection(ConnectionString)
                Conexion.Open()
                Using Comando As New SqlCommand("SELECT COUNT(*) FROM eFact_GruposComprobantes WHERE IdGrupo = @IdGrupo", Conexion)
                    Comando.Parameters.AddWithValue("@IdGrupo", IdGrupo)
                    ' COUNT(*) always returns one row, so an unknown IdGrupo yields 0 and False
                    ' rather than Nothing.
                    Return CInt(Comando.ExecuteScalar()) > 0
                End Using
            End Using
        End Function

        ''' <summary>Los UUID de cada grupo del proyecto Guardata dado, por grupo.</summary>
        Public Function GetUUIDsPorGrupo(ByVal IdGuardataProject As Integer) As Dictionary(Of Integer, List(Of String))
            Dim Grupos As New Dictionary(Of Integer, List(Of String))
            Using Conexion As New SqlConnection(ConnectionString)
                Conexion.Open()
                ' The inner join leaves out groups that have no detail rows, so such a group has
                ' no key in the result; a project with no groups gives an empty dictionary.
                Using Comando As New SqlCommand("SELECT G.IdGrupo, D.UUID FROM eFact_GruposComprobantes G INNER JOIN eFact_GruposComprobantesDet D ON D.IdGrupo = G.IdGrupo WHERE G.IdGuardataProject = @IdGuardataProject ORDER BY G.IdGrupo", Conexion)
                    Comando.Parameters.AddWithValue("@IdGuardataProject", IdGuardataProject)
                    Using Lector As SqlDataReader = Comando.ExecuteReader()
                        While Lector.Read()
                            Dim IdGrupo As Integer = CInt(Lector(0))
                            ' The list is created the first time a group's id appears. Rows for
                            ' group 7 with UUIDs A and B become {7: [A, B]}.
                            If Not Grupos.ContainsKey(IdGrupo) Then Grupos.Add(IdGrupo, New List(Of String))
                            Grupos(IdGrupo).Add(CStr(Lector(1)))
                        End While
                    End Using
                End Using
            End Using
            Return Grupos
        End Function

        ''' <summary>Los UUID del grupo.</summary>
        Public Function GetUUIDs(ByVal IdGrupo As Integer) As List(Of String)
            Dim UUIDs As New List(Of String)
            Using Conexion As New SqlConnection(ConnectionString)
                Conexion.Open()
                Using Comando As New SqlCommand("SELECT UUID FROM eFact_GruposComprobantesDet WHERE IdGrupo = @IdGrupo", Conexion)
                    Comando.Parameters.AddWithValue("@IdGrupo", IdGrupo)
                    Using Lector As SqlDataReader = Comando.ExecuteReader()
                        While Lector.Read()
                            UUIDs.Add(CStr(Lector(0)))
                        End While
                    End Using
                End Using
            End Using
            Return UUIDs
        End Function

        ''' <summary>
        ''' Crea el grupo con sus UUID y devuelve su IdGrupo. Los UUID van en una sola sentencia; si falla, el
        ''' encabezado recién creado se borra.
        ''' </summary>
        Public Function InsertGrupo(ByVal NombreGrupo As String, ByVal DescripcionGrupo As String, ByVal IdGuardataProject As Integer, ByVal UUIDs As IList(Of String)) As Integer
            Using Conexion As New SqlConnection(ConnectionString)
                Conexion.Open()
                Dim IdGrupo As Integer
                ' SCOPE_IDENTITY returns the identity made by this INSERT in this batch, as a
                ' decimal, hence the CInt.
                Using Comando As New SqlCommand("INSERT INTO eFact_GruposComprobantes (NombreGrupo, DescripcionGrupo, IdGuardataProject, FechaCreacion) VALUES (@NombreGrupo, @DescripcionGrupo, @IdGuardataProject, GETDATE()); SELECT SCOPE_IDENTITY()", Conexion)
                    Comando.Parameters.AddWithValue("@NombreGrupo", If(NombreGrupo, String.Empty))
                    Comando.Parameters.AddWithValue("@DescripcionGrupo", If(DescripcionGrupo, String.Empty))
                    Comando.Parameters.AddWithValue("@IdGuardataProject", IdGuardataProject)
                    IdGrupo = CInt(Comando.ExecuteScalar())
                End Using
                ' Header and details are not in one transaction, so a failed detail insert is
                ' undone by deleting the header. The bare Throw then passes the original error to
                ' the caller.
                Try
                    InsertUUIDs(IdGrupo, UUIDs, Conexion)
                Catch
                    Using Comando As New SqlCommand("DELETE FROM eFact_GruposComprobantes WHERE IdGrupo = @IdGrupo", Conexion)
                        Comando.Parameters.AddWithValue("@IdGrupo", IdGrupo)
                        Comando.ExecuteNonQuery()
                    End Using
                    Throw
                End Try
                Return IdGrupo
            End Using
        End Function

        ''' <summary>Añade UUID a un grupo existente (todos o ninguno: una sola sentencia).</summary>
        Public Sub AddUUIDs(ByVal IdGrupo As Integer, ByVal UUIDs As IList(Of String))
            Using Conexion As New SqlConnection(ConnectionString)
                Conexion.Open()
                InsertUUIDs(IdGrupo, UUIDs, Conexion)
            End Using
        End Sub

        Private Sub InsertUUIDs(ByVal IdGrupo As Integer, ByVal UUIDs As IList(Of String), ByVal Conexion As SqlConnection)
            ' An empty list sends no statement, and the group is left with no UUIDs.
            If UUIDs.Count = 0 Then Exit Sub
            Using Comando As New SqlCommand()
                Comando.Connection = Conexion
                Dim Renglones As New List(Of String)
                ' @IdGrupo is added once and shared by every row of the VALUES list.
                Comando.Parameters.AddWithValue("@IdGrupo", IdGrupo)
                For i As Integer = 0 To UUIDs.Count - 1
                    ' Each UUID gets its own numbered parameter. Two UUIDs give "(@IdGrupo,
                    ' @UUID0), (@IdGrupo, @UUID1)".
                    Renglones.Add(String.Format("(@IdGrupo, @UUID{0})", i))
                    Comando.Parameters.AddWithValue("@UUID" & i, UUIDs(i))
                Next
                ' A single statement means SQL Server stores either all of the rows or none of
                ' them. A VALUES list in SQL Server takes at most 1000 rows, and a command takes
                ' at most 2100 parameters.
                Comando.CommandText = "INSERT INTO eFact_GruposComprobantesDet (IdGrupo, UUID) VALUES " & String.Join(", ", Renglones)
                Comando.ExecuteNonQuery()
            End Using
        End Sub

    End Class
End Namespace
