' Wraps the stored procedures behind the department and position catalogs. Each function opens its
' own SqlConnection from MOD_GLOBAL.gCONFIG.CONN_STRING_SIST, runs one procedure through a
' SqlDataAdapter, and closes and disposes everything in Finally. Readers hand back the filled
' DataTable, the validators turn the first row's flag column into a Boolean, and the two save
' routines read the instance's underscore fields, which must be filled before the call. No
' connection or transaction is shared between calls, so a validate-then-update sequence runs as
' separate round trips. An exception inside a Try is shown in a MessageBox and not rethrown, and
' the function then yields its return type's default.
Imports System.Data.SqlClient


Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

#Region "Declaracion de variables Puestos"

#End Region

#Region "Métodos"
    ''' <summary>
    ''' Returns the departments the procedure selects for one company and department key, both
    ''' trimmed before they are sent. If either argument is Nothing, Trim throws inside the Try, the
    ''' message box appears, and the function yields Nothing instead of a table.
    ''' </summary>
    Shared Function GetCatDepartamentos(ClaveEmp As String, ClaveDepto As String) As DataTable
        ' Declared without a value so that Finally can test for Nothing when the constructor or
        ' Open fails before assignment.
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable
        Try
            ' A new connection per call. Any pooling comes from the provider, not from this class.
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            ' CommandTimeout is in seconds, so 30000 lets a procedure run for about 8 hours 20
            ' minutes before the client gives up.
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_GetDepartamentos_"
            ' The (name, value) overload infers the SQL type from the .NET value. Trim strips
            ' padding, so "  01 " is sent as "01".
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            daNomina = New SqlDataAdapter(cmdt1)
            ' Fill leaves an already open connection open, which is why Finally closes it
            ' explicitly.
            daNomina.Fill(dtNomina)
            ' Return inside Try still runs Finally before control leaves the function.
            Return dtNomina
        Catch ex As Exception
            ' After the message, execution reaches End Function with no Return, so the caller
            ' receives Nothing and must check for it before reading rows.
            MessageBox.Show("CLS_GENERAL.GetCatDepartamentos : " & ex.Message)
        Finally
            ' The Nothing checks cover a failure before assignment. Close runs before Dispose, and
            ' closing an already closed connection does nothing.
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetCatDepartamentos, filtered by company alone; the procedure decides how
    ''' departments relate to cost centres.
    ''' </summary>
    Shared Function GetCatDeptosCCostos(ClaveEmp As String) As DataTable
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_GetDeptosCCostos_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            daNomina = New SqlDataAdapter(cmdt1)
            daNomina.Fill(dtNomina)
            Return dtNomina
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatDeptosCCostos : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no arguments, so which workers count as supervisors is decided entirely by the
    ''' procedure. On error it yields Nothing.
    ''' </summary>
    Shared Function GetTrabSupervisores() As DataTable
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_GetTrabSupervisores_"
            daNomina = New SqlDataAdapter(cmdt1)
            daNomina.Fill(dtNomina)
            Return dtNomina
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetTrabSupervisores : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves a department from the instance's fields: company, department, description, account,
    ''' cost centre, user, head and previous head, relation flag, division, concepts, factor and
    ''' category. Any of the trimmed string fields left as Nothing makes Trim throw before the
    ''' procedure is called. The function yields 0 after a successful Fill and, by default, also
    ''' after a caught error.
    ''' </summary>
    Function ActualizaDepartamentos() As Integer
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_ActualizaDeptos_"
            ' The procedure's parameter is @CLAVE_COMPANIA while the readers use @CLAVE_EMPRESA.
            ' Each name must match its own procedure exactly.
            cmdt1.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cmdt1.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim)
            cmdt1.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cmdt1.Parameters.Add("@CUENTA", _Cuenta.Trim)
            cmdt1.Parameters.Add("@CCOSTO", _CveCentroCosto.Trim)
            cmdt1.Parameters.Add("@USUARIO", _Usuario.Trim)
            cmdt1.Parameters.Add("@CVEJEFE", _ClaveJefe.Trim)
            cmdt1.Parameters.Add("@APLCAREL", _AplicaRel.Trim)
            cmdt1.Parameters.Add("@JEFEANT", _ClaveAnterior.Trim)
            cmdt1.Parameters.Add("@CLAVE_DIVISION", _CveDivision.Trim)
            cmdt1.Parameters.Add("@CVECONCEPTOS", _CveConceptos.Trim)
            ' _FactorSD is passed as it is, not trimmed, so its own .NET type sets the parameter
            ' type.
            cmdt1.Parameters.Add("@FACTOR_SD", _FactorSD)
            cmdt1.Parameters.Add("@CVE_CATEGORIA", _CveCategoriaDepto.Trim)
            da = New SqlDataAdapter(cmdt1)
            ' Fill is used only to execute the procedure. Any rows it returns land in dt and are
            ' discarded.
            da.Fill(dt)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaDepartamentos : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Asks the procedure to delete one department and reports the EXISTE_REGISTRO flag from the
    ''' first returned row. It uses only its arguments, not the instance's fields.
    ''' </summary>
    Function BorraDepartamentos(CveEmp As String, CveDepto As String) As Boolean
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        ' Starts as False, so an empty result or a caught error leaves the function returning
        ' False.
        Dim ExisteReg As Boolean
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_BorraDepartamento_"
            cmdt1.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_DEPTO", CveDepto.Trim)
            da = New SqlDataAdapter(cmdt1)
            da.Fill(dt)
            ' dt is created with New and never reassigned, so the row count is the test that
            ' matters here. Zero rows skips the read that would otherwise throw.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' A first row holding "SI" gives True; "NO" or any other text gives False.
                ExisteReg = IIf(dt.Rows(0)("EXISTE_REGISTRO") = "SI", True, False)
            End If
            Return ExisteReg
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraDepartamentos : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the procedure reports workers tied to the given company and position,
    ''' returning True only when the first row's EXISTE column equals "SI".
    ''' </summary>
    Shared Function ValidaExisteTrabReplica(CveEmp As String, CvePue As String) As Boolean
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        ' Stays False when the procedure returns no rows or when an exception is caught.
        Dim res As Boolean
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_ValidaExisteTrabReplica_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim)
            da = New SqlDataAdapter(cmdt1)
            da.Fill(dt)
            ' Guards Rows(0): with zero rows the flag is never read and res keeps False.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                res = IIf(dt.Rows(0)("EXISTE") = "SI", True, False)
            End If
            Return res
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ValidaExisteTrabReplica : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same check as ValidaExisteTrabReplica, but through a different procedure. True needs EXISTE
    ''' = "SI" in the first row; an empty result yields False.
    ''' </summary>
    Shared Function ValidaExisteCatPuestoReplica_(CveEmp As String, CvePue As String) As Boolean
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim res As Boolean
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_ValidaExisteCatPuestoReplica_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim)
            da = New SqlDataAdapter(cmdt1)
            da.Fill(dt)
            ' The row-count guard keeps an empty result from throwing on Rows(0), leaving res
            ' False.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                res = IIf(dt.Rows(0)("EXISTE") = "SI", True, False)
            End If
            Return res
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ValidaExisteCatPuestoReplica_ : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the replica update for one company and position and returns whatever table the
    ''' procedure produces. The user is taken from the global session (MOD_GLOBAL.gUSUARIO.Login),
    ''' not from an argument.
    ''' </summary>
    Shared Function ActualizaCatPuestoReplica_(CveEmp As String, CvePue As String) As DataTable
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_ActualizaCatPuestoReplica_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim)
            ' If no user is logged in, gUSUARIO or its Login may be Nothing; the resulting
            ' exception is caught and the function yields Nothing.
            cmdt1.Parameters.Add("@USUARIO", MOD_GLOBAL.gUSUARIO.Login.Trim)
            da = New SqlDataAdapter(cmdt1)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaCatPuestoReplica_ : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends a company, position, category and operation code to the relation replica procedure.
    ''' The meaning of Opera's values is decided by the procedure, so callers must pass the codes it
    ''' expects, already trimmed here.
    ''' </summary>
    Shared Function ActualizaRelReplica_(CveEmp As String, CvePue As String, CveCat As String, Opera As String) As DataTable
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_ActualizaRelReplica_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim)
            cmdt1.Parameters.Add("@CLAVE_CATEGORIA", CveCat.Trim)
            cmdt1.Parameters.Add("@OPERACION", Opera.Trim)
            da = New SqlDataAdapter(cmdt1)
            da.Fill(dt)
            ' The caller receives the procedure's result table, or Nothing after a caught error.
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaRelReplica_ : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads a single position by company and position key. Zero rows means no match, while Nothing
    ''' means an error was shown.
    ''' </summary>
    Shared Function GetCatPuestosUnico(CveEmp As String, CvePue As String) As DataTable
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_GetPuestosUnico_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim)
            da = New SqlDataAdapter(cmdt1)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPuestosUnico : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the relation rows the procedure finds for a company and position, with the same
    ''' empty-versus-Nothing distinction as the other readers.
    ''' </summary>
    Shared Function GetRelMarcaReplica(CveEmp As String, CvePue As String) As DataTable
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_GetRelMarcaReplica_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim)
            da = New SqlDataAdapter(cmdt1)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetRelMarcaReplica : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists positions filtered by company, department and position. How blank keys widen the
    ''' filter is up to the procedure.
    ''' </summary>
    Shared Function GetCatPuestos(ClaveEmp As String, ClaveDepto As String, ClavePuesto As String) As DataTable
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_GetPuestos_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            ' All three keys are trimmed, so a Nothing position key throws here and the message
            ' box reports it.
            cmdt1.Parameters.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            daNomina = New SqlDataAdapter(cmdt1)
            daNomina.Fill(dtNomina)
            Return dtNomina
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPuestos : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the VALOR column of the first row as a string instead of a table.
    ''' </summary>
    Shared Function GetCatPuestosBuscaReferencias(ClaveEmp As String, ClaveDepto As String, ClavePuesto As String) As String
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_GetPuestosBuscaReferencias_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            cmdt1.Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            cmdt1.Parameters.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            daNomina = New SqlDataAdapter(cmdt1)
            daNomina.Fill(dtNomina)
            ' With zero rows, Rows(0) throws; a DBNull in VALOR fails the String conversion.
            ' Either exception is caught and the function yields Nothing.
            Dim Valor As String = dtNomina.Rows(0)("VALOR")
            Return Valor
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPuestosBuscaReferencias : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists the factor types for one company through sp_CAT_GetTipoFacPuestos_, which
    ''' GetCatTipoFactor's name does not mirror.
    ''' </summary>
    Shared Function GetCatTipoFactor(ClaveEmp As String) As DataTable
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_GetTipoFacPuestos_"
            cmdt1.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            daNomina = New SqlDataAdapter(cmdt1)
            daNomina.Fill(dtNomina)
            Return dtNomina
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatTipoFactor : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves a position from 26 instance fields covering keys, pay, headcount, account, activities,
    ''' union fee, origin department, the occupation code, projection amounts, hierarchy, voucher
    ''' settings, active flag and cap. Every trimmed field must be non-Nothing before the call. The
    ''' function yields 0 whether the Fill succeeds or an error is caught.
    ''' </summary>
    Function ActualizaPuestos() As Integer
        Dim objConn As SqlConnection
        Dim cmdt1 As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Try
            objConn = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            objConn.Open()
            cmdt1 = New SqlCommand
            cmdt1.Connection = objConn
            cmdt1.CommandTimeout = 30000
            cmdt1.CommandType = CommandType.StoredProcedure
            cmdt1.CommandText = "sp_CAT_ActualizaPuestos_"
            cmdt1.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            cmdt1.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim)
            cmdt1.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim)
            cmdt1.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cmdt1.Parameters.Add("@TIPOFACTOR", _TipoFactor.Trim)
            cmdt1.Parameters.Add("@SUELDOBASE", _SueldoBase.Trim)
            cmdt1.Parameters.Add("@PLAZAS", _Plazas.Trim)
            cmdt1.Parameters.Add("@CUENTA", _Cuenta.Trim)
            cmdt1.Parameters.Add("@ACTIVIDAD1", _Actividad1.Trim)
            cmdt1.Parameters.Add("@ACTIVIDAD2", _Actividad2.Trim)
            ' The parameter name must match the procedure's parameter text exactly as written
            ' here. The value is sent untrimmed with its own .NET type.
            cmdt1.Parameters.Add("@COUTASINDICAL", _CuotaSindical)
            cmdt1.Parameters.Add("@USUARIO", _Usuario.Trim)
            cmdt1.Parameters.Add("@DEPTO_ORIGEN", _CveDeptoOrigen.Trim)
            cmdt1.Parameters.Add("@CVEPCUPSTPS", _CveOcupacionSTPS.Trim)
            ' The five projection values and the voucher and cap values below are passed as they
            ' are, not trimmed, so their field types decide the SQL types.
            cmdt1.Parameters.Add("@PROY_IMPORTE", _Proy_Importe)
            cmdt1.Parameters.Add("@PROY_DIAS", _Proy_Dias)
            cmdt1.Parameters.Add("@PROY_HORAS", _Proy_Horas)
            cmdt1.Parameters.Add("@PROY_PDOM", _Proy_Pdom)
            cmdt1.Parameters.Add("@PROY_CEXTRA", _Proy_Cextra)
            cmdt1.Parameters.Add("@CVEPUESTOJERARQUICO", _CvePuestoJerarquico.Trim)
            cmdt1.Parameters.Add("@VALES_FRECUENCIA", _Vales_Frec)
            cmdt1.Parameters.Add("@VALES_DIAS", _Vales_dias)
            cmdt1.Parameters.Add("@VALES_TIPO", _vales_tipo)
            cmdt1.Parameters.Add("@VALES_IMPORTE", _vales_importe)
            cmdt1.Parameters.Add("@ACTIVO", _Activo.Trim)
            cmdt1.Parameters.Add("@TOPESM", _Tope_SM)
            da = New SqlDataAdapter(cmdt1)
            ' Executes the save. Any returned rows are ignored, and the 0 below is constant rather
            ' than a count from the database.
            da.Fill(dt)
            Return 0
        Catch ex As Exception
            ' After this message the function ends without Return, giving the Integer default 0,
            ' the same value as a successful save.
            MessageBox.Show("CLS_GENERAL.ActualizaPuestos : " & ex.Message)
        Finally
            If objConn IsNot Nothing Then objConn.Close()
            If cmdt1 IsNot Nothing Then cmdt1.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If objConn IsNot Nothing Then objConn.Dispose()
        End Try
    End Function

#End Region

End Class
End Namespace
