' Stand-in del satélite Facturak (LORVAVEX.MINETRA.Satelites.Facturak): sólo lo que
' ReciboNETCore llama de él.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.Entities
    ''' <summary>Una asignación usuario-sucursal del libro eFact_UserSucursal (una fila).</summary>
    Public Class CLS_UserSucursalEntity
    End Class

    ''' <summary>Una asignación usuario-serie del libro eFact_UserSerie (una fila).</summary>
    Public Class CLS_UserSerieEntity
    End Class
End Namespace

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.DataLayer
    ''' <summary>
    ''' Asignaciones de usuarios a sucursales: una entidad por fila del libro eFact_UserSucursal que cumple el filtro.
    ''' </summary>
    Public Class CLS_UserSucursalDAO
        Public Function GetUserSucursal(ByVal Filtro As String) As IList(Of Entities.CLS_UserSucursalEntity)
            Dim Lista As New List(Of Entities.CLS_UserSucursalEntity)
            For i As Integer = 1 To ModFilas.ContarFilas("eFact_UserSucursal", Filtro)
                Lista.Add(New Entities.CLS_UserSucursalEntity)
            Next
            Return Lista
        End Function
    End Class

    ''' <summary>
    ''' Asignaciones de usuarios a series: una entidad por fila del libro eFact_UserSerie que cumple el filtro.
    ''' </summary>
    Public Class CLS_UserSerieDAO
        Public Function GetUserSerie(ByVal Filtro As String) As IList(Of Entities.CLS_UserSerieEntity)
            Dim Lista As New List(Of Entities.CLS_UserSerieEntity)
            For i As Integer = 1 To ModFilas.ContarFilas("eFact_UserSerie", Filtro)
                Lista.Add(New Entities.CLS_UserSerieEntity)
            Next
            Return Lista
        End Function
    End Class

    Friend Module ModFilas
        ''' <summary>Filas de la tabla de encabezado del libro que cumplen el filtro; 0 si el libro no existe.</summary>
        Friend Function ContarFilas(ByVal BookName As String, ByVal Filtro As String) As Integer
            Dim Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString}
            Dim Tabla As String = Maestra.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(Tabla) Then Return 0
            Dim Total As Object = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {0} WHERE {1}", Tabla, Filtro), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            If Total Is Nothing OrElse IsDBNull(Total) Then Return 0
            Return CInt(Total)
        End Function
    End Module
End Namespace
