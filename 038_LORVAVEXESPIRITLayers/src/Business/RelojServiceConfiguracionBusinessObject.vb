' Loads and saves the clock service configuration by handing each call to a newly created
' RelojServiceConfiguracionDataObject.
Imports LORVAVEX.ESPIRIT.Layers.Entities
Imports LORVAVEX.ESPIRIT.Layers.Data

Namespace Business

    Public Class RelojServiceConfiguracionBusinessObject

        ''' <summary>
        ''' Reassigned on every call, so no data-object state carries over between a load and a
        ''' save.
        ''' </summary>
        Private _RelojServiceConfiguracionDAL As RelojServiceConfiguracionDataObject

        Public Function LoadConfigurationService() As RelojServiceConfiguracionEntityObject
            _RelojServiceConfiguracionDAL = New RelojServiceConfiguracionDataObject
            Return _RelojServiceConfiguracionDAL.LoadConfigurationService
        End Function
        ''' <summary>
        ''' Returns the data object's integer result unchanged.
        ''' </summary>
        Public Function SaveConfigurationService(RelojServiceConfiguracionInfo As RelojServiceConfiguracionEntityObject) As Integer
            _RelojServiceConfiguracionDAL = New RelojServiceConfiguracionDataObject
            Return _RelojServiceConfiguracionDAL.SaveConfigurationService(RelojServiceConfiguracionInfo)
        End Function

    End Class

End Namespace
