' Passes loading and saving of the clock service configuration straight to
' RelojServiceConfiguracionDataObject. Each call creates a fresh data object, so nothing carries
' over between calls, and the save hands back the data layer's integer result unchanged.
Imports LORVAVEX.ESPIRIT.Layers.Utilities.CDataConverter
Imports LORVAVEX.ESPIRIT.Layers.Utilities
Imports LORVAVEX.ESPIRIT.Layers.Data
Imports LORVAVEX.ESPIRIT.Layers.Entities

Namespace Business
Public Class RelojServiceConfiguracionBusinessObject

    Dim _RelojServiceConfiguracionDAL As RelojServiceConfiguracionDataObject

    Public Function LoadConfigurationService() As RelojServiceConfiguracionEntityObject
        _RelojServiceConfiguracionDAL = New RelojServiceConfiguracionDataObject

        Return _RelojServiceConfiguracionDAL.LoadConfigurationService
    End Function

    Public Function SaveConfigurationService(ByVal RelojServiceConfiguracionInfo As RelojServiceConfiguracionEntityObject) As Integer
        _RelojServiceConfiguracionDAL = New RelojServiceConfiguracionDataObject

        Return _RelojServiceConfiguracionDAL.SaveConfigurationService(RelojServiceConfiguracionInfo)
    End Function

End Class
End Namespace
