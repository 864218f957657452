' Builds SQL that limits data to what a user's profiles grant. dbPERFILES_USUARIO is joined to
' dbPERFILES_DET on Clave_Perfil, keeping detail rows with permiso = 1 for the given
' Clave_usuario. The lookup methods each fix one TipoDato letter and join a catalog table on
' Clave_Dato to return a key and a description, optionally filtered by clave_empresa.
' GetPermisionsUser returns its query as text without running it, and
' GetTrabjadoresByBusinesAndUser embeds that text in a batch that fills a temporary table and
' filters dbENC77 against it. Every string argument placed inside quotes has its single quotes
' doubled first.
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace DataLayer
Public Class CLS_ProfileUser_DAL

    'Constantes
    Public Const HeaderTableName As String = "dbPERFILES_USUARIO"


    ''' <summary>
    ''' Obtener las empresas asociadas al usuario(PERFILES)
    ''' </summary>
    ''' <returns>cve153</returns>
    Public Function GetBusiness(ByVal Login As String) As DataTable
        Try
            Dim str_Sql As New StringBuilder
            str_Sql.AppendLine("SELECT ")
            str_Sql.AppendFormat("{0}.{1},", "dbENC102", "cve153")
            str_Sql.AppendFormat("{0}.{1} ", "dbENC102", "txt204")
            str_Sql.AppendFormat("FROM {0} ", HeaderTableName)
            str_Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbPERFILES_DET", "Clave_Perfil", HeaderTableName, "Clave_Perfil")
            str_Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC102", "cve153", "dbPERFILES_DET", "Clave_Dato")
            str_Sql.AppendLine("WHERE ")
            str_Sql.AppendFormat("{0}.{1} = 'E'", "dbPERFILES_DET", "TipoDato")
            str_Sql.AppendFormat("AND {0}.{1} = 1 ", "dbPERFILES_DET", "permiso")
            ' Doubling single quotes keeps Login inside the string literal. For example, ab'c is
            ' written as 'ab''c'.
            str_Sql.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, "Clave_usuario", Replace(Login, "'", "''"))

            Return SqlHelper.ExecuteDatatable(str_Sql.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetBusinessDal:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Obtener las las sucursal asociadas al usuario(PERFILES)
    ''' </summary>
    Public Function GetBRANCHOFFICE(ByVal Login As String, Optional ByVal Business As String = "") As DataTable
        ' Same shape as GetBusiness but with TipoDato 'S', matched on the branch table dbENC7.cve16.
        ' The Business filter is added only when Business has non-blank text.
        Try
            Dim str_Sql As New StringBuilder
            str_Sql.AppendLine("SELECT ")
            str_Sql.AppendFormat("{0}.{1},", "dbENC7", "cve16")
            str_Sql.AppendFormat("{0}.{1} ", "dbENC7", "txt12")
            str_Sql.AppendFormat("FROM {0} ", HeaderTableName)
            str_Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbPERFILES_DET", "Clave_Perfil", HeaderTableName, "Clave_Perfil")
            str_Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC7", "cve16", "dbPERFILES_DET", "Clave_Dato")
            str_Sql.AppendLine("WHERE ")
            str_Sql.AppendFormat("{0}.{1} = 'S'", "dbPERFILES_DET", "TipoDato")
            str_Sql.AppendFormat("AND {0}.{1} = 1 ", "dbPERFILES_DET", "permiso")
            str_Sql.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, "Clave_usuario", Replace(Login, "'", "''"))
            If Not String.IsNullOrWhiteSpace(Business) Then
                str_Sql.AppendFormat("AND {0}.{1}= '{2}'", "dbENC7", "clave_empresa", Replace(Business, "'", "''"))
            End If
            Return SqlHelper.ExecuteDatatable(str_Sql.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetBusinessDal:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Obtener los departamentos asociados al usuario(PERFILES)
    ''' </summary>
    ''' <returns>cve3,txt2</returns>
    Public Function GetDepartament(ByVal Login As String, Optional ByVal Business As String = "") As DataTable
        Try
            Dim str_Sql As New StringBuilder
            str_Sql.AppendLine("SELECT ")
            str_Sql.AppendFormat("{0}.{1},", "dbENC2", "cve3")
            str_Sql.AppendFormat("{0}.{1} ", "dbENC2", "txt2")
            str_Sql.AppendFormat("FROM {0} ", HeaderTableName)
            str_Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbPERFILES_DET", "Clave_Perfil", HeaderTableName, "Clave_Perfil")
            str_Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC2", "cve3", "dbPERFILES_DET", "Clave_Dato")
            str_Sql.AppendLine("WHERE ")
            str_Sql.AppendFormat("{0}.{1} = 'D'", "dbPERFILES_DET", "TipoDato")
            str_Sql.AppendFormat("AND {0}.{1} = 1 ", "dbPERFILES_DET", "permiso")
            str_Sql.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, "Clave_usuario", Replace(Login, "'", "''"))

            If Not String.IsNullOrWhiteSpace(Business) Then
                str_Sql.AppendFormat("AND {0}.{1}= '{2}' ", "dbENC2", "clave_empresa", Replace(Business, "'", "''"))
            End If

            Return SqlHelper.ExecuteDatatable(str_Sql.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetBusinessDal:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern with TipoDato 'P', returning dbENC5.cve10 and txt6. The
    ''' dbENC5.clave_empresa filter is added only when Business has non-blank text.
    ''' </summary>
    Public Function GetJob(ByVal Login As String, Optional ByVal Business As String = "") As DataTable
        Try
            Dim str_Sql As New StringBuilder
            str_Sql.AppendLine("SELECT ")
            str_Sql.AppendFormat("{0}.{1},", "dbENC5", "cve10")
            str_Sql.AppendFormat("{0}.{1} ", "dbENC5", "txt6")
            str_Sql.AppendFormat("FROM {0} ", HeaderTableName)
            str_Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbPERFILES_DET", "Clave_Perfil", HeaderTableName, "Clave_Perfil")
            str_Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC5", "cve10", "dbPERFILES_DET", "Clave_Dato")
            str_Sql.AppendLine("WHERE ")
            str_Sql.AppendFormat("{0}.{1} = 'P'", "dbPERFILES_DET", "TipoDato")
            str_Sql.AppendFormat("AND {0}.{1} = 1 ", "dbPERFILES_DET", "permiso")
            str_Sql.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, "Clave_usuario", Replace(Login, "'", "''"))

            If Not String.IsNullOrWhiteSpace(Business) Then
                str_Sql.AppendFormat("AND {0}.{1}= '{2}' ", "dbENC5", "clave_empresa", Replace(Business, "'", "''"))
            End If

            Return SqlHelper.ExecuteDatatable(str_Sql.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetBusinessDal:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtener la consulta de los permisos asociados al usuario(PERFILES)
    ''' </summary>
    Public Function GetPermisionsUser(ByVal Login As String) As String
        Try
            Dim str_Sql As New StringBuilder
            str_Sql.AppendLine("SELECT ")
            str_Sql.AppendFormat("{0}.{1},", "dbPERFILES_DET", "TipoDato")
            str_Sql.AppendFormat("{0}.{1} ", "dbPERFILES_DET", "Clave_Dato")
            str_Sql.AppendFormat("FROM {0} ", "dbPERFILES_DET")
            str_Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", HeaderTableName, "Clave_Perfil", "dbPERFILES_DET", "Clave_Perfil")
            str_Sql.AppendFormat("WHERE {0}.{1} = 1 ", "dbPERFILES_DET", "permiso")
            str_Sql.AppendFormat("AND {0}.{1} = '{2}'", HeaderTableName, "Clave_usuario", Replace(Login, "'", "''"))

            Return str_Sql.ToString
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends one batch that creates #PERFILES, fills it, selects workers and drops the table. A
    ''' dbENC77 row is kept only when cve340, cve111, cve109, cve110, cve329 and the linked
    ''' dbENC73.cve116 each appear in #PERFILES under E, S, D, P, F and N. A user with no grant of
    ''' any one letter gets no rows.
    ''' </summary>
    Public Function GetTrabjadoresByBusinesAndUser(ByVal Login As String, ByVal Business As String, Optional AllColumns As Boolean = False)
        Try
            Dim str_Sql As New StringBuilder
            ' The # prefix makes this a SQL Server temporary table scoped to the session. That is
            ' why creation, fill, use and drop are all sent together in one command text.
            str_Sql.AppendLine("CREATE TABLE #PERFILES(TIPO nvarchar(5),CLAVE nvarchar(20)) ")
            str_Sql.AppendLine("INSERT INTO #PERFILES ")
            str_Sql.AppendFormat("{0} ", GetPermisionsUser(Login))
            str_Sql.AppendLine("SELECT ")
            str_Sql.AppendFormat("{0}.{1},", "dbENC77", "cve107")
            ' NOMBRE_C joins txt91, txt92 and txt93 with single spaces and treats nulls as empty.
            ' For example, 'A', NULL, 'C' gives 'A  C' with two spaces.
            str_Sql.AppendFormat("ISNULL({0}.{1},'') + ' '+ISNULL({0}.{2},'') +' '+ISNULL({0}.{3},'') AS NOMBRE_C ", "dbENC77", "txt91", "txt92", "txt93")
            If AllColumns Then
                ' When AllColumns is true, all columns of both joined tables follow the two
                ' computed columns, so cve107 appears twice in the result.
                str_Sql.AppendLine(",* ")
            End If
            str_Sql.AppendFormat("FROM {0} ", "dbENC77")
            str_Sql.AppendFormat("INNER JOIN DBENC73 ON {0}.{1} = {2}.{3} ", "dbENC73", "Num_Doc", "dbENC77", "num75")
            str_Sql.AppendLine("WHERE ")
            ' #PERFILES columns take tempdb's collation, and COLLATE DATABASE_DEFAULT avoids a
            ' collation conflict in each comparison. The E test requires cve340 to equal Business
            ' and Business to be among the user's E grants.
            str_Sql.AppendFormat("{0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'E' AND CLAVE = '{2}') ", "dbENC77", "cve340", Replace(Business, "'", "''"))
            str_Sql.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'S') ", "dbENC77", "cve111")
            str_Sql.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'D') ", "dbENC77", "cve109")
            str_Sql.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'P') ", "dbENC77", "cve110")
            str_Sql.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'F') ", "dbENC77", "cve329")
            str_Sql.AppendFormat("AND {0}.{1} COLLATE DATABASE_DEFAULT IN (SELECT CLAVE FROM #PERFILES WHERE TIPO = 'N') ", "dbENC73", "cve116")
            str_Sql.AppendFormat("ORDER BY {0}.{1} DROP TABLE #PERFILES ", "dbENC77", "cve107")

            Return SqlHelper.ExecuteDatatable(str_Sql.ToString, CONFIG.SystemConnectionString, 9999)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
End Namespace
