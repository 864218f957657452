Imports System.Data.SqlClient

Namespace ESPIRIT.BusinessLayer
' Capa de negocio que el manifiesto (NR730011) nombra ESPIRIT.BusinessLayer: los grupos, compañías, tipos de nómina,
' periodos, conceptos, sucursales y el cálculo del manifiesto están una vez, en GarreVel; aquí sólo lo que le falta.

Public Class CLS_GrupoBAL
    Inherits GarreVel.DataLayer.CLS_GrupoDAL
End Class

Public Class CLS_CatalogoCompaniaBAL
    Inherits GarreVel.DataLayer.CLS_CatalogoCompaniaDAL
End Class

Public Class CLS_CatalogoTipoNominaBAL
    Inherits GarreVel.DataLayer.CLS_CatalogoTipoNominaDAL
End Class

Public Class CLS_ConceptosBAL
    Inherits GarreVel.BusinessLayer.CLS_ConceptosBAL
End Class

Public Class CLS_ManifiestoBAL
    Inherits GarreVel.DataLayer.CLS_ManifiestoDAL
End Class

Public Class CLS_PeriodosBAL
    Inherits GarreVel.BusinessLayer.CLS_PeriodosBAL

    ''' <summary>
    ''' Un renglón con EXISTE verdadero cuando el periodo tiene kardex; Nothing si falla.
    ''' </summary>
    Public Function VerificaExistePeriodo(ByVal CvePeriodo As String) As DataTable
        Dim Tabla As New DataTable
        Try
            Using cn As New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST), cms As New SqlCommand("sp_VerificaExistePeriodo_", cn)
                cms.CommandType = CommandType.StoredProcedure
                cms.Parameters.AddWithValue("@CvePeriodo", CvePeriodo)
                Using dta As New SqlDataAdapter(cms)
                    dta.Fill(Tabla)
                End Using
            End Using
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("VerificaExistePeriodo : " & ex.Message)
            Return Nothing
        End Try
    End Function
End Class

Public Class CLS_SucursalBAL
    Inherits GarreVel.BusinessLayer.CLS_SucursalBAL

    ''' <summary>
    ''' Todas las sucursales de la empresa ('*' todas), con la clave "empresa|sucursal" que el manifiesto parte en '|'.
    ''' </summary>
    Public Function GetCatalogoSucursalTodoByEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim Tabla As New DataTable
        Try
            Using cn As New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST), cms As New SqlCommand("sp_CLS_CATALOGOS_GetCatalogoSucursalTodoByEmpresa_", cn)
                cms.CommandType = CommandType.StoredProcedure
                cms.Parameters.AddWithValue("@CveEmpresa", CveEmpresa)
                Using dta As New SqlDataAdapter(cms)
                    dta.Fill(Tabla)
                End Using
            End Using
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursalTodoByEmpresa : " & ex.Message)
            Return Nothing
        End Try
    End Function
End Class
End Namespace
