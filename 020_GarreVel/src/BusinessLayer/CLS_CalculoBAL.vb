Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
''' <summary>
''' Catálogos de la pantalla de cálculo (NC610010/NC620010 de VeltaRix): las compañías y tipos de nómina del perfil del
''' usuario, los tipos de ausentismo de la compañía y las ramas del IMSS. Son los procedimientos del catálogo de la
''' nómina (los mismos que CLS_CATALOGOS de LORVAVEX.ESPIRIT) en la base del sistema.
''' </summary>
Public Class CLS_CalculoBAL

    Private Shared Function Catalogo(ByVal Procedimiento As String, ByVal Parametros As Hashtable) As DataTable
        Try
            Return SqlHelper.GetTableFromStoredProcedure(Procedimiento, Parametros, [GLOBAL].CONFIG.SystemConnectionString, 30000)
        Catch ex As Exception
            MessageBox.Show(String.Format("{0} : {1}", Procedimiento, ex.Message))
            Return Nothing
        End Try
    End Function

    ''' <summary>Las compañías que el perfil del usuario deja ver.</summary>
    Public Function GetCatalogoCompaniasPfl(ByVal Usuario As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_", New Hashtable From {{"@USUARIO", If(Usuario, "").Trim}})
    End Function

    ''' <summary>Los tipos de nómina de la compañía que el perfil del usuario deja ver.</summary>
    Public Function GetCatalogoTiposNominaPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoTiposNomina_Pfl_", New Hashtable From {{"@USUARIO", If(Usuario, "").Trim}, {"@CVEEMPRESA", If(CveEmpresa, "").Trim}})
    End Function

    ''' <summary>Los tipos de ausentismo de la compañía.</summary>
    Public Function GetCatalogoTipoAusentismosEmpresa(ByVal CveEmpresa As String) As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoAusentismosEmpresa_", New Hashtable From {{"@CVEEMPRESA", If(CveEmpresa, "").Trim}})
    End Function

    ''' <summary>Las ramas del seguro social.</summary>
    Public Function GetCatalogoRamaImss() As DataTable
        Return Catalogo("sp_CLS_CATALOGOS_GetCatalogoRamasImss_", Nothing)
    End Function

End Class
End Namespace
