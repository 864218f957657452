''' <summary>
''' Business layer for workers: each method puts a new CLS_TrabajadorDataObject in the shared field
''' and forwards to it, and GetTrabajadorActivo also checks the Activo flag.
''' </summary>
Public Class CLS_TrabajadorBusinessObject

    Private m_TrabajadorDAO As CLS_TrabajadorDataObject

    Public Function GetTrabajadoresActivosTable() As DataTable
        m_TrabajadorDAO = New CLS_TrabajadorDataObject
        Return m_TrabajadorDAO.GetTrabajadoresActivosTable
    End Function

    Public Function GetTrabajador(ClaveTrabajador As Integer) As CLS_TrabajadorInfo
        Try
            m_TrabajadorDAO = New CLS_TrabajadorDataObject
            Return m_TrabajadorDAO.GetTrabajador(ClaveTrabajador)
        Catch Excepcion As Exception
            Throw Excepcion
        End Try

    End Function

    Public Function GetTrabajadorActivo(ClaveTrabajador As Integer) As CLS_TrabajadorInfo
        Try
            m_TrabajadorDAO = New CLS_TrabajadorDataObject
            Dim Trabajador As CLS_TrabajadorInfo = m_TrabajadorDAO.GetTrabajador(ClaveTrabajador)
            ' Nothing is returned both when no worker comes back and when the worker is inactive,
            ' so callers can't tell the two cases apart.
            If Trabajador IsNot Nothing AndAlso Trabajador.Activo Then
                Return Trabajador
            End If
            Return Nothing
        Catch Excepcion As Exception
            Throw Excepcion
        End Try
    End Function

End Class
