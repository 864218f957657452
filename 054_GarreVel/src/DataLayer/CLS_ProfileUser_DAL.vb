' Builds SQL text against the user-profile tables and returns the catalog entries that a login's
' profiles grant: businesses, branch offices, departments and jobs. Each lookup joins the user
' header to profile detail rows by Clave_Perfil, then joins a catalog whose code equals
' Clave_Dato, keeping rows with one type letter and permiso = 1. String inputs pass through
' SqlText before being embedded in quoted literals, and results come from
' SqlHelper.ExecuteDatatable on the system connection string. GetPermisionsUser only returns
' SELECT text, which GetTrabjadoresByBusinesAndUser inserts into a temporary table before
' filtering workers against it in one batch.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_ProfileUser_DAL
    ''' <summary>
    ''' Table linking users to profiles; every query reaches the profile detail through its
    ''' Clave_Perfil and filters its Clave_usuario column by the login.
    ''' </summary>
    Public Const HeaderTableName As String = "dbPERFILES_USUARIO"
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a '...' literal in the built SQL,
    ''' e.g. O'Neil becomes O''Neil; Nothing passes through, and AppendFormat writes a null argument
    ''' as an empty string.
    ''' </summary>
    Private Shared Function SqlText(Value As String) As String
        If Value Is Nothing Then Return Nothing
        Return Value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the business code and text for each detail row of type 'E' with permiso = 1 under
    ''' any profile assigned to Login; a login with no such rows yields an empty table.
    ''' </summary>
    Public Function GetBusiness(Login As String) As DataTable
        Try
            Dim Query As New System.Text.StringBuilder
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1},", TableName.dbENC102.ToString, tblddictionary102.cve153.ToString)
            Query.AppendFormat("{0}.{1} ", TableName.dbENC102.ToString, tblddictionary102.txt204.ToString)

            Query.AppendFormat("FROM {0} ", HeaderTableName)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Perfil.ToString, HeaderTableName, tblPerfiles.Clave_Perfil.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", TableName.dbENC102.ToString, tblddictionary102.cve153.ToString, TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Dato.ToString)
            Query.AppendLine("WHERE ")
            Query.AppendFormat("{0}.{1} = 'E'", TableName.dbPERFILES_DET.ToString, tblPerfiles.TipoDato.ToString)
            Query.AppendFormat("AND {0}.{1} = 1 ", TableName.dbPERFILES_DET.ToString, tblPerfiles.permiso.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, tblPerfilesUsuario.Clave_usuario.ToString, SqlText(Login))

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            ' Wraps any failure, including connection or SQL errors, in a new Exception that keeps
            ' only the original message text behind a fixed prefix, not the inner exception.
            Throw New Exception(String.Format("GetBusinessDal:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Same join chain as GetBusiness, but against the branch catalog with type 'S' entries.
    ''' </summary>
    Public Function GetBRANCHOFFICE(Login As String, Optional Business As String = "") As DataTable
        Try
            Dim Query As New System.Text.StringBuilder
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1},", TableName.dbENC7.ToString, tblEmpresaSucursales.cve16.ToString)
            Query.AppendFormat("{0}.{1} ", TableName.dbENC7.ToString, tblEmpresaSucursales.txt12.ToString)
            Query.AppendFormat("FROM {0} ", HeaderTableName)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Perfil.ToString, HeaderTableName, tblPerfiles.Clave_Perfil.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", TableName.dbENC7.ToString, tblEmpresaSucursales.cve16.ToString, TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Dato.ToString)
            Query.AppendLine("WHERE ")
            Query.AppendFormat("{0}.{1} = 'S'", TableName.dbPERFILES_DET.ToString, tblPerfiles.TipoDato.ToString)
            Query.AppendFormat("AND {0}.{1} = 1 ", TableName.dbPERFILES_DET.ToString, tblPerfiles.permiso.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, tblPerfilesUsuario.Clave_usuario.ToString, SqlText(Login))
            ' An empty, whitespace-only or omitted Business leaves all permitted branches of the
            ' login; otherwise the branches are narrowed to those whose clave_empresa equals it.
            If Not String.IsNullOrWhiteSpace(Business) Then
                Query.AppendFormat("AND {0}.{1}= '{2}'", TableName.dbENC7.ToString, tblEmpresaSucursales.clave_empresa.ToString, SqlText(Business))
            End If

            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Throw New Exception(String.Format("GetBusinessDal:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Department lookup: type 'D' detail rows joined to the department catalog by cve3, with the
    ''' same optional Business narrowing on the catalog's clave_empresa as the branch lookup.
    ''' </summary>
    Public Function GetDepartament(Login As String, Optional Business As String = "") As DataTable
        Try
            Dim Query As New System.Text.StringBuilder
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1},", TableName.dbENC2.ToString, tblDepartamento.cve3.ToString)
            Query.AppendFormat("{0}.{1} ", TableName.dbENC2.ToString, tblDepartamento.txt2.ToString)
            Query.AppendFormat("FROM {0} ", HeaderTableName)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Perfil.ToString, HeaderTableName, tblPerfiles.Clave_Perfil.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", TableName.dbENC2.ToString, tblDepartamento.cve3.ToString, TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Dato.ToString)
            Query.AppendLine("WHERE ")
            Query.AppendFormat("{0}.{1} = 'D'", TableName.dbPERFILES_DET.ToString, tblPerfiles.TipoDato.ToString)
            Query.AppendFormat("AND {0}.{1} = 1 ", TableName.dbPERFILES_DET.ToString, tblPerfiles.permiso.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, tblPerfilesUsuario.Clave_usuario.ToString, SqlText(Login))
            If Not String.IsNullOrWhiteSpace(Business) Then
                Query.AppendFormat("AND {0}.{1}= '{2}' ", TableName.dbENC2.ToString, tblDepartamento.clave_empresa.ToString, SqlText(Business))
            End If
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Throw New Exception(String.Format("GetBusinessDal:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Job lookup: type 'P' detail rows joined to the job catalog by cve10, optionally narrowed to
    ''' one business through that catalog's clave_empresa.
    ''' </summary>
    Public Function GetJob(Login As String, Optional Business As String = "") As DataTable
        Try
            Dim Query As New System.Text.StringBuilder
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1},", TableName.dbENC5.ToString, tblPuestos.cve10.ToString)
            Query.AppendFormat("{0}.{1} ", TableName.dbENC5.ToString, tblPuestos.txt6.ToString)
            Query.AppendFormat("FROM {0} ", HeaderTableName)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Perfil.ToString, HeaderTableName, tblPerfiles.Clave_Perfil.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", TableName.dbENC5.ToString, tblPuestos.cve10.ToString, TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Dato.ToString)
            Query.AppendLine("WHERE ")
            Query.AppendFormat("{0}.{1} = 'P'", TableName.dbPERFILES_DET.ToString, tblPerfiles.TipoDato.ToString)
            Query.AppendFormat("AND {0}.{1} = 1 ", TableName.dbPERFILES_DET.ToString, tblPerfiles.permiso.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, tblPerfilesUsuario.Clave_usuario.ToString, SqlText(Login))
            If Not String.IsNullOrWhiteSpace(Business) Then
                Query.AppendFormat("AND {0}.{1}= '{2}' ", TableName.dbENC5.ToString, tblPuestos.clave_empresa.ToString, SqlText(Business))
            End If
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Throw New Exception(String.Format("GetBusinessDal:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Builds, but does not run, a SELECT of TipoDato and Clave_Dato for every permitted detail row
    ''' across all of Login's profiles, with no type filter, so every letter comes back; the column
    ''' order must stay TIPO then CLAVE to feed #PERFILES.
    ''' </summary>
    Public Function GetPermisionsUser(Login As String) As String
        Try
            Dim Query As New System.Text.StringBuilder
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1},", TableName.dbPERFILES_DET.ToString, tblPerfiles.TipoDato.ToString)
            Query.AppendFormat("{0}.{1} ", TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Dato.ToString)
            Query.AppendFormat("FROM {0} ", TableName.dbPERFILES_DET.ToString)
            Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", HeaderTableName, tblPerfiles.Clave_Perfil.ToString, TableName.dbPERFILES_DET.ToString, tblPerfiles.Clave_Perfil.ToString)
            Query.AppendFormat("WHERE {0}.{1} = 1 ", TableName.dbPERFILES_DET.ToString, tblPerfiles.permiso.ToString)
            Query.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, tblPerfilesUsuario.Clave_usuario.ToString, SqlText(Login))
            Return Query.ToString
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns workers whose business, branch, department, job and two further codes each appear
    ''' among the login's permitted profile entries, with the business also pinned to Business; it
    ''' is declared without a return type, so callers receive an Object holding the table.
    ''' </summary>
    Public Function GetTrabjadoresByBusinesAndUser(Login As String, Business As String, Optional AllColumns As Boolean = False)
        Try
            ''CREAR TABLA CON PERFILES
            Dim Query As New System.Text.StringBuilder
            ' #PERFILES exists only for this batch's connection; the INSERT takes the text from
            ' GetPermisionsUser as its source, so its two selected columns fill TIPO and CLAVE in
            ' order.
            Query.AppendLine("CREATE TABLE #PERFILES(TIPO nvarchar(5),CLAVE nvarchar(20)) ")
            Query.AppendLine("INSERT INTO #PERFILES ")
            Query.AppendFormat("{0} ", GetPermisionsUser(Login))
            ''SEntecia de traer a los trabajadores
            Query.AppendLine("SELECT ")
            Query.AppendFormat("{0}.{1},", TableName.dbENC77.ToString, tblPersonal.cve107.ToString) 'cve107
            ' ISNULL turns each missing name part into an empty string so one null does not null
            ' the whole NOMBRE_C; 'Ana', NULL, 'Ruiz' gives 'Ana  Ruiz' with two spaces.
            Query.AppendFormat("ISNULL({0}.{1},'') + ' '+ISNULL({0}.{2},'') +' '+ISNULL({0}.{3},'') AS NOMBRE_C ", TableName.dbENC77.ToString, tblPersonal.txt91.ToString, tblPersonal.txt92.ToString, tblPersonal.txt93.ToString)
            ' Appends every column of both joined tables after the two computed ones, so the
            ' worker key also appears a second time.
            If AllColumns Then
                Query.AppendLine(",* ")
            End If
            Query.AppendFormat("FROM {0} ", TableName.dbENC77.ToString)
            ' Matches each worker's num75 to a payroll header's Num_Doc; workers without a
            ' matching header are dropped by the inner join.
            Query.AppendFormat("INNER JOIN DBENC73 ON {0}.{1} = {2}.{3} ", TableName.dbENC73.ToString, tblEncabezadoNomina.Num_Doc.ToString, TableName.dbENC77.ToString, tblPersonal.num75.ToString)
            Query.AppendLine("WHERE ")
            ' COLLATE DATABASE_DEFAULT lets the permanent columns compare with the temporary
            ' table's columns without a collation conflict; the 'E' test also requires CLAVE to
            ' equal Business, so a business outside the login's profiles returns no rows.
            Query.AppendFormat("{0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'E' AND CLAVE = '{2}') ", TableName.dbENC77.ToString, tblPersonal.cve340.ToString, SqlText(Business))
            Query.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'S') ", TableName.dbENC77.ToString, tblPersonal.cve111.ToString)
            Query.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'D') ", TableName.dbENC77.ToString, tblPersonal.cve109.ToString)
            Query.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'P') ", TableName.dbENC77.ToString, tblPersonal.cve110.ToString)
            ' Each IN is a separate requirement: a worker is kept only if all six codes have
            ' entries, and a profile with no rows of some letter, such as 'F', returns no workers
            ' at all.
            Query.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'F') ", TableName.dbENC77.ToString, tblPersonal.cve329.ToString)
            Query.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'N') ", TableName.dbENC73.ToString, tblEncabezadoNomina.cve116.ToString)
            ' The DROP runs in the same batch right after the ordered SELECT, so the temporary
            ' table is removed once the rows are produced.
            Query.AppendFormat("ORDER BY {0}.{1} DROP TABLE #PERFILES ", TableName.dbENC77.ToString, tblPersonal.cve107.ToString)
            Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            ' Rethrows only the message text, without the prefix used by the other lookups.
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
End Namespace
