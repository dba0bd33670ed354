Namespace Entities
''' <summary>
''' The settings of the hand punch download: where the download utility lies and how it is
''' called, where it leaves the punch file, whether worker keys carry a company prefix, and the
''' user recorded as the one who authorized the punches.
''' </summary>
Public Class ConfiguracionEntityObject
    Public Property ClockStationPath As String = String.Empty
    Public Property ClockStationApp As String = String.Empty
    Public Property ClockStationOutputPath As String = String.Empty
    Public Property ClockStationOutputFile As String = String.Empty
    Public Property ConfigurarionPath As String = String.Empty
    Public Property ConfigurationFile As String = String.Empty
    Public Property HasPrefix As Boolean
    Public Property Usuario As String = String.Empty
End Class
End Namespace
