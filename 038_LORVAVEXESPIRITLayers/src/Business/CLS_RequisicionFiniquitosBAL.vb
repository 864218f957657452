' Capa de negocio de las requisiciones de finiquito que usa FINIQUITOS (026, NC660010 / NC660010_01):
' consulta, alta/cambio y borrado sobre CLS_RequisicionFiniquitoDAL (dbREQFINIQUITOS), que a su vez
' graba las líneas por CLS_RequisicionResFiniquitoDAL (dbREQRESFINIQUITO).
Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports LORVAVEX.ESPIRIT.Layers.Data

Namespace Business
    Public Class CLS_RequisicionFiniquitosBAL

        ''' <summary>
        ''' La requisición activa con ese ID y sus líneas, o Nothing.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Id As Integer) As CLS_RequisicionFiniquitoInfo
            Return New CLS_RequisicionFiniquitoDAL().GetEntityObjects(Id)
        End Function

        ''' <summary>
        ''' Las requisiciones activas de la empresa (Nothing si no hay), para el listado de NC660010.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Clave_Compania As String) As List(Of CLS_RequisicionFiniquitoInfo)
            Return New CLS_RequisicionFiniquitoDAL().GetEntityObjects(Clave_Compania)
        End Function

        ''' <summary>
        ''' Da de alta la requisición (ID 0) o la actualiza; devuelve el ID nuevo o las filas afectadas, 0 si no grabó.
        ''' </summary>
        Public Function Save(ByVal ReqFiniquito As CLS_RequisicionFiniquitoInfo) As Integer
            If ReqFiniquito Is Nothing Then Return 0
            Dim dal As New CLS_RequisicionFiniquitoDAL()
            If ReqFiniquito.ID = 0 Then
                Return dal.Insert(ReqFiniquito)
            End If
            Return dal.Update(ReqFiniquito)
        End Function

        ''' <summary>
        ''' Borra la requisición; devuelve las filas borradas.
        ''' </summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Return New CLS_RequisicionFiniquitoDAL().Delete(Id)
        End Function

    End Class
End Namespace
