' Runs the system database's stored procedures for job positions, position groups, staffing
' integration, profiles, per-company screen locks and user profiles. Each method opens its own
' connection from gCONFIG.CONN_STRING_SIST and builds a stored-procedure command. The parameters
' come either from the method's arguments or from the instance's underscore fields, so those
' fields must be set before an instance method is called. Each method fills a DataTable and closes
' and disposes everything in Finally. Errors are shown in a message box and not rethrown, so the
' caller gets the return type's default. Saving a profile chains ActualizaPerfilesGral into the
' recursive tree walk of InsertDataAccess2.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

#Region "Propiedades"

#End Region

#Region "Metodos"


#Region "Actualiza Puestos (Unico Db Maestra)"

    ''' <summary>
    ''' Sends the position fields to sp_CAT_ActualizaPuestosUnico_ and returns 0; the result set the
    ''' procedure fills is never read. Every string field it trims must be non-Nothing beforehand,
    ''' since Trim on Nothing throws and the call then ends in the message box.
    ''' </summary>
    Public Function ActualizaPuestosUnico() As Integer
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable

        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            ' CommandTimeout is in seconds, so 30000 lets the procedure run about 8.3 hours (30000
            ' / 3600) before the client gives up; every command here uses the same value.
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_ActualizaPuestosUnico_"
            ' Parameters.Add(name, value) infers the SQL type from the .NET value, as AddWithValue
            ' does; Trim strips leading and trailing blanks, so " 01 " reaches the procedure as
            ' "01".
            COMMAND.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            COMMAND.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim)
            COMMAND.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            COMMAND.Parameters.Add("@TIPOFACTOR", _TipoFactor.Trim)
            COMMAND.Parameters.Add("@SUELDOBASE", _SueldoBase.Trim)
            COMMAND.Parameters.Add("@PLAZAS", _Plazas.Trim)
            COMMAND.Parameters.Add("@CUENTA", _Cuenta.Trim)
            COMMAND.Parameters.Add("@ACTIVIDAD1", _Actividad1.Trim)
            COMMAND.Parameters.Add("@ACTIVIDAD2", _Actividad2.Trim)
            ' _CuotaSindical, the _Proy_ fields and the vales fields go without Trim, so each of
            ' those parameters takes its type from the field's declared type.
            COMMAND.Parameters.Add("@COUTASINDICAL", _CuotaSindical)
            COMMAND.Parameters.Add("@USUARIO", "")
            COMMAND.Parameters.Add("@CVEPCUPSTPS", _CveOcupacionSTPS.Trim)
            COMMAND.Parameters.Add("@PROY_IMPORTE", _Proy_Importe)
            COMMAND.Parameters.Add("@PROY_DIAS", _Proy_Dias)
            COMMAND.Parameters.Add("@PROY_HORAS", _Proy_Horas)
            COMMAND.Parameters.Add("@PROY_PDOM", _Proy_Pdom)
            COMMAND.Parameters.Add("@PROY_CEXTRA", _Proy_Cextra)
            COMMAND.Parameters.Add("@CVEPUESTOJERARQUICO", _CvePuestoJerarquico.Trim)
            COMMAND.Parameters.Add("@VALES_FRECUENCIA", _Vales_Frec)
            COMMAND.Parameters.Add("@VALES_DIAS", _Vales_dias)
            COMMAND.Parameters.Add("@VALES_TIPO", _vales_tipo)
            COMMAND.Parameters.Add("@VALES_IMPORTE", _vales_importe)
            COMMAND.Parameters.Add("@ACTIVO", _Activo.Trim)

            ' Fill runs the procedure on the already open connection and leaves it open, so
            ' closing it is left to the Finally block.
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)

            ' Assigning the function name sets the return value; the Catch path never assigns it,
            ' so an Integer function also returns 0 there and only the message box shows the
            ' failure.
            ActualizaPuestosUnico = 0
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaPuestosUnico : " & exC.Message)
        Finally
            ' The guards are needed because a variable stays Nothing when the failure comes before
            ' it is assigned; for example, a bad connection string leaves COMMAND and ADAPTADOR
            ' unset. DTCaptura needs no guard since it is created at declaration.
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try

    End Function

#End Region

#Region "Actualiza Grupo Puestos"

    Public Function ActualizaGrupoPuestos(ByVal Opercion As String) As Integer
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable

        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_ActualizaGrupoPuestos_"
            COMMAND.Parameters.Add("@CLAVE_EMPRESA", _CveEmpresa.Trim)
            COMMAND.Parameters.Add("@CLAVE_GRUPO", _CvePuesto.Trim)
            COMMAND.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            COMMAND.Parameters.Add("@OPERACION", Opercion.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            ActualizaGrupoPuestos = 0
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaGrupoPuestos : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try

    End Function

#End Region

#Region "Busca deptos y puestos de cada empresa"

    ''' <summary>
    ''' Returns the EXISTE column of the first row the procedure gives for the company, department
    ''' and position fields. If no rows come back, Rows(0) throws, the message box appears and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function BuscaDeptoPuestosByEmpresa() As String
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable

        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_BuscaDeptoPuestoByEmpresa_"
            COMMAND.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            COMMAND.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim)
            COMMAND.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim)

            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)

            ' The cell is converted to String implicitly, so a DBNull in EXISTE throws here and
            ' also ends with Nothing as the result.
            Dim Existe As String = DTCaptura.Rows(0).Item("EXISTE")

            BuscaDeptoPuestosByEmpresa = Existe

        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.BuscaDeptoPuestosByEmpresa : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try

    End Function

#End Region

#Region "Integra Staffing General (Liquidaciones)"

    ''' <summary>
    ''' Runs sp_integra_staffinggral_ with no parameters and reads no instance field, so its effect
    ''' depends only on database state; it returns 0 whether or not it succeeded.
    ''' </summary>
    Public Function IntegraStaffingGral() As Integer
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable

        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_integra_staffinggral_"
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            IntegraStaffingGral = 0

        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.IntegraStaffingGral : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try

    End Function

#End Region

#Region "Integra Replica Staffing General (Liquidaciones)"

    ''' <summary>
    ''' Being Shared, this can be called as CLS_GENERAL.IntegraReplicaStaffingGral() without an
    ''' instance; it follows the same pattern as IntegraStaffingGral but runs
    ''' sp_Integra_ReplicaStaffingGral_.
    ''' </summary>
    Public Shared Function IntegraReplicaStaffingGral() As Integer
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable

        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_Integra_ReplicaStaffingGral_"
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            IntegraReplicaStaffingGral = 0
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.IntegraReplicaStaffingGral : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try

    End Function

#End Region

#Region "Borra Puestos por depto"

    ''' <summary>
    ''' Takes its keys as arguments rather than from fields, so no instance setup is needed. Resp
    ''' starts as False and becomes True only when the first returned row has EXISTE_REGISTRO equal
    ''' to "SI". A row with "NO", an empty result and any exception all give False.
    ''' </summary>
    Public Function BorraPuestos(ByVal CveEmp As String, ByVal CvePue As String, ByVal CveDepto As String) As Boolean
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable
        Dim Resp As Boolean
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_BorraPuestos_"
            COMMAND.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
            COMMAND.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim)
            COMMAND.Parameters.Add("@CLAVE_DEPTO", CveDepto.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            If Not DTCaptura Is Nothing Then
                If DTCaptura.Rows.Count > 0 Then
                    ' Both IIf branches are constants, so IIf evaluating both of them has no side
                    ' effect here.
                    Resp = IIf(DTCaptura.Rows(0).Item("EXISTE_REGISTRO") = "SI", True, False)
                End If
            End If
            BorraPuestos = Resp
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.BorraPuestos : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Function

#End Region

#Region "Borra Puestos Unico"

    ''' <summary>
    ''' Same pattern as BorraPuestos without the department key, calling sp_CAT_BorraPuestosUnicos_;
    ''' the result is True only for "SI" in EXISTE_REGISTRO of the first row.
    ''' </summary>
    Public Function BorraPuestosUnico(ByVal CveEmp As String, ByVal CvePue As String) As Boolean
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable
        Dim Resp As Boolean
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_BorraPuestosUnicos_"
            COMMAND.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
            COMMAND.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            If Not DTCaptura Is Nothing Then
                If DTCaptura.Rows.Count > 0 Then
                    Resp = IIf(DTCaptura.Rows(0).Item("EXISTE_REGISTRO") = "SI", True, False)
                End If
            End If
            BorraPuestosUnico = Resp
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.BorraPuestosUnico : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Function

#End Region

#Region "Catalogos de PERFILES"

#Region "Catalogo de Perfiles"

    ''' <summary>
    ''' Shared lookup that returns the table filled by sp_CAT_GetPerfiles_ for the trimmed profile
    ''' key; on failure the Catch shows a message and the caller receives Nothing.
    ''' </summary>
    Public Shared Function GetCatPerfiles(ByVal Clave As String) As DataTable
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_GetPerfiles_"
            COMMAND.Parameters.Add("@CLAVE_PERFIL", Clave.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            ' A Return inside Try still runs the Finally block before control leaves, so the
            ' connection is already closed when the caller gets the table.
            Return DTCaptura
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPerfiles : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Function

#End Region

#Region "Actualizacion de perfiles"

    ''' <summary>
    ''' Writes _CvePerfil, _Descripcion and _Usuario through sp_CAT_ActualizaPerfiles_; all three
    ''' are trimmed, so none may be Nothing.
    ''' </summary>
    Public Function ActualizaPerfiles() As Integer
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_ActualizaPerfiles_"
            COMMAND.Parameters.Add("@CLAVE_PERFIL", _CvePerfil.Trim)
            COMMAND.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            COMMAND.Parameters.Add("@USUARIO", _Usuario.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            ActualizaPerfiles = 0
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaPerfiles : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Function
#End Region

#Region "Actualiza Bloqueo de Pantallas por Empresa"

    ''' <summary>
    ''' Sends company, screen key, description, lock flag and user from the fields to
    ''' sp_ActualizaBloqueoPantalla_; _BlqPantalla is trimmed like the others, so the flag reaches
    ''' the procedure as text.
    ''' </summary>
    Public Function ActualizaBloqueoPantalla() As Integer
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_ActualizaBloqueoPantalla_"
            COMMAND.Parameters.Add("@CVE_EMP", _CveEmpresa.Trim)
            COMMAND.Parameters.Add("@CVE_PAN", _CvePantalla.Trim)
            COMMAND.Parameters.Add("@DES_PAN", _DesPantalla.Trim)
            COMMAND.Parameters.Add("@BLQ_PAN", _BlqPantalla.Trim)
            COMMAND.Parameters.Add("@USUARIO", _Usuario.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            ActualizaBloqueoPantalla = 0
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaBloqueoPantalla : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Function

#End Region

#Region "Detalle de perfiles"

    ''' <summary>
    ''' Shared; returns the rows of sp_CAT_LlenaPerfiles_ for the trimmed profile key, or Nothing if
    ''' anything fails.
    ''' </summary>
    Public Shared Function LlenaPerfiles(ByVal Perfil As String) As DataTable
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_LlenaPerfiles_"
            COMMAND.Parameters.Add("@CLAVE_PERFIL", Perfil.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            Return DTCaptura
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.LlenaPerfiles : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Function

#End Region

#Region "ACTUALIZA PERFILES GRAL"

    ''' <summary>
    ''' Saves a profile in two steps. First it runs sp_CAT_ActualizaPerfilesGral_ for the profile
    ''' key; then InsertDataAccess2 walks the children of Tree.Nodes(0) and writes only the
    ''' permissions whose checkbox differs from PERMISO in data. data must have ID and PERMISO
    ''' columns. An empty tree makes Nodes(0) throw after the procedure has already run.
    ''' </summary>
    Public Function ActualizaPerfilesGral(ByVal Tree As TreeView, ByVal data As DataTable) As Integer
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_ActualizaPerfilesGral_"
            COMMAND.Parameters.Add("@CLAVE_PERFIL", _CvePerfil.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            ' The outer connection stays open during the walk, and each level of InsertDataAccess2
            ' opens its own, even for a node with no children. So a path root, child, grandchild
            ' holds four connections at once.
            InsertDataAccess2(_CvePerfil.Trim, Tree.Nodes(0), data)
            ActualizaPerfilesGral = 0
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaPerfilesGral : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' For each child of Parent, finds the Data row whose ID equals the node's Tag. When the
    ''' checkbox state differs from that row's PERMISO, it calls sp_AfectaPerfiles_ with 1 for
    ''' checked or 0 for unchecked, then recurses into the child. A node with no matching row is not
    ''' written, but its children are still visited.
    ''' </summary>
    Private Shared Sub InsertDataAccess2(ByVal Perfil As String, ByVal Parent As TreeNode, ByVal Data As DataTable)
        Dim DTCaptura As New DataTable
        Dim ADAPTADOR As SqlDataAdapter
        Dim SQL_Partic As SqlConnection
        Dim Command As SqlCommand
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            Command = New SqlCommand
            Command.Connection = SQL_Partic
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Dim node As TreeNode
            For Each node In Parent.Nodes
                ' IIf yields the Integer 1 or 0, which the Boolean declaration turns back into
                ' True or False, so Requerido simply mirrors node.Checked.
                Dim Requerido As Boolean = IIf(node.Checked = True, 1, 0)

                ' The Tag is concatenated into a DataTable filter expression, so a Tag of 12 gives
                ' "ID = 12". Non-numeric text makes Select throw, and a Tag of Nothing leaves "ID
                ' = ", which also fails.
                Dim ROWSPERMISOS() As DataRow = Data.Select("ID = " & node.Tag)
                Dim Permiso As Boolean
                If ROWSPERMISOS.Length > 0 Then
                    ' Only the first matching row is used if several share the ID; the cell is
                    ' converted to Boolean implicitly, so a DBNull there throws.
                    Permiso = ROWSPERMISOS(0).Item("PERMISO")
                    ' Worked case: a checked node with Tag 12 whose row has PERMISO False gives
                    ' Requerido True and Permiso False, so the procedure runs with @PERMISO 1. If
                    ' both were True, nothing would be sent.
                    If Requerido <> Permiso Then
                        ' The loop reuses one command object, so clearing drops the previous
                        ' node's parameters; without it, the next Add calls would append a second
                        ' set of @CVEPERFIL, @ID and @PERMISO.
                        Command.Parameters.Clear()
                        Command.CommandText = "sp_AfectaPerfiles_"
                        Command.Parameters.Add("@CVEPERFIL", Perfil.Trim)
                        Command.Parameters.Add("@ID", node.Tag)
                        Command.Parameters.Add("@PERMISO", IIf(node.Checked = True, 1, 0))
                        ' A new adapter is built for each changed node, and all results pile into
                        ' the same DTCaptura, which nothing reads afterwards.
                        ADAPTADOR = New SqlDataAdapter(Command)
                        ADAPTADOR.Fill(DTCaptura)
                    End If
                End If

                ' Recursion happens whether or not the node was written. Because the nested call
                ' catches its own exceptions, a failure deep in one branch shows a message and
                ' this loop carries on with the next sibling.
                InsertDataAccess2(Perfil, node, Data)
            Next
        Catch ex As Exception
            MessageBox.Show("InsertDataAccess2 : " & ex.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not Command Is Nothing Then Command.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Walks the same tree shape as InsertDataAccess2 but with a plain text command, updating
    ''' dbPERFILES_DET for every child without comparing against any table. Each visited node costs
    ''' one UPDATE.
    ''' </summary>
    Private Shared Sub InsertDataAccess(ByVal Perfil As String, ByVal Parent As TreeNode)
        Dim SQL_Partic As SqlConnection
        Dim Command As SqlCommand
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            Command = New SqlCommand
            Command.Connection = SQL_Partic
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.Text
            Dim node As TreeNode
            For Each node In Parent.Nodes
                ' The permiso value is spliced into the SQL text, but IIf can only yield 1 or 0.
                ' The profile key and ID go as parameters, with the ID sent as the Tag's string
                ' form.
                Dim sqltext As String = "update dbPERFILES_DET set permiso = " & IIf(node.Checked = True, 1, 0) & " where (CLAVE_PERFIL=@CLAVE_PERFIL) and (ID=@ID) "
                Command.CommandText = sqltext
                Command.Parameters.Clear()
                Command.Parameters.AddWithValue("@CLAVE_PERFIL", Perfil.Trim)
                Command.Parameters.AddWithValue("@ID", node.Tag.ToString)
                ' ExecuteNonQuery runs the update at once; a key pair with no matching row changes
                ' nothing, and the recursion below still descends into that node's children.
                Command.ExecuteNonQuery()
                InsertDataAccess(Perfil, node)
            Next
        Catch ex As Exception
            MessageBox.Show("CLS_ESTUDER.InsertDataAccess : " & ex.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not Command Is Nothing Then Command.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Sub

#End Region

#End Region

#Region "Actualizar Perfiles Usuarios"

#Region "Catalogo de Perfiles Usuarios"

    ''' <summary>
    ''' Shared fetch from sp_CAT_GetPerfilesUsuarios_ using the user key, the operation and dbPASS,
    ''' each trimmed before sending; it returns Nothing on failure.
    ''' </summary>
    Public Shared Function GetCatPerfilesUsuario(ByVal Clave As String, ByVal Operacion As String, ByVal dbPASS As String) As DataTable
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_GetPerfilesUsuarios_"
            COMMAND.Parameters.Add("@CLAVE_USUARIO", Clave.Trim)
            COMMAND.Parameters.Add("@OPERACION", Operacion.Trim)
            COMMAND.Parameters.Add("@DBPASS", dbPASS.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            Return DTCaptura
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPerfilesUsuario : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Function

#End Region

#Region "Actualizacion de Perfiles de Usuario"

    Public Function ActualizaPerfilesUsuario() As Integer
        Dim SQL_Partic As SqlConnection
        Dim COMMAND As SqlCommand
        Dim ADAPTADOR As SqlDataAdapter
        Dim DTCaptura As New DataTable
        Try
            SQL_Partic = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQL_Partic.Open()
            COMMAND = New SqlCommand
            COMMAND.Connection = SQL_Partic
            COMMAND.CommandTimeout = 30000
            COMMAND.CommandType = CommandType.StoredProcedure
            COMMAND.CommandText = "sp_CAT_ActualizaPerfilesUsuarios_"
            COMMAND.Parameters.Add("@CLAVE_USUARIO", _CveLogin.Trim)
            COMMAND.Parameters.Add("@CLAVE_PERFIL", _CvePerfil.Trim)
            COMMAND.Parameters.Add("@DBPASS", gCONFIG.DbPass)
            COMMAND.Parameters.Add("@USUARIO", _Usuario.Trim)
            COMMAND.Parameters.Add("@REQ_ACCESO", _ReqAcceso.Trim)
            COMMAND.Parameters.Add("@REQ_MODIFICAR", _ReqModificar.Trim)
            ADAPTADOR = New SqlDataAdapter(COMMAND)
            ADAPTADOR.Fill(DTCaptura)
            ActualizaPerfilesUsuario = 0
        Catch exC As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaPerfilesUsuario : " & exC.Message)
        Finally
            If Not SQL_Partic Is Nothing Then SQL_Partic.Close()
            If Not COMMAND Is Nothing Then COMMAND.Dispose()
            DTCaptura.Dispose()
            If Not ADAPTADOR Is Nothing Then ADAPTADOR.Dispose()
            If Not SQL_Partic Is Nothing Then SQL_Partic.Dispose()
        End Try
    End Function

#End Region

#End Region

#End Region

End Class
End Namespace
