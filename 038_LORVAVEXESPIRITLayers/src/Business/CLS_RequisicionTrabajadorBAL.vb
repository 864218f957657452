' Capa de negocio de las requisiciones de personal que usa CAPTURAS (007, NC820010 y su captura NC810010):
' consulta de activas e inactivas, una por ID, alta/cambio y borrado sobre CLS_RequisicionTrabajadorDAL (dbREQTRABAJADOR).
Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports LORVAVEX.ESPIRIT.Layers.Data

Namespace Business
    Public Class CLS_RequisicionTrabajadorBAL

        ''' <summary>
        ''' Las requisiciones activas (lista vacía si no hay), para el listado de NC820010.
        ''' </summary>
        Public Function GetActiveEntityObject() As List(Of CLS_RequisicionTrabajadorInfo)
            Return New CLS_RequisicionTrabajadorDAL().GetActiveEntityObject()
        End Function

        ''' <summary>
        ''' Las requisiciones inactivas (lista vacía si no hay).
        ''' </summary>
        Public Function GetInActiveEntityObject() As List(Of CLS_RequisicionTrabajadorInfo)
            Return New CLS_RequisicionTrabajadorDAL().GetInActiveEntityObject()
        End Function

        ''' <summary>
        ''' La requisición con ese ID, o Nothing.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Id As Integer) As CLS_RequisicionTrabajadorInfo
            Return New CLS_RequisicionTrabajadorDAL().GetEntityObjects(Id)
        End Function

        ''' <summary>
        ''' Da de alta la requisición (ID 0) o la actualiza; devuelve el ID nuevo o las filas afectadas.
        ''' </summary>
        Public Function Save(ByVal Requisicion As CLS_RequisicionTrabajadorInfo) As Integer
            If Requisicion Is Nothing Then Return 0
            Dim dal As New CLS_RequisicionTrabajadorDAL()
            If Requisicion.ID = 0 Then
                Return dal.Insert(Requisicion)
            End If
            Return dal.Update(Requisicion)
        End Function

        ''' <summary>
        ''' Borra la requisición; devuelve las filas borradas.
        ''' </summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Return New CLS_RequisicionTrabajadorDAL().Delete(Id)
        End Function

    End Class
End Namespace
