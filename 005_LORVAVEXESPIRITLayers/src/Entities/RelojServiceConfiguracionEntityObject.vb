Namespace Entities
''' <summary>
''' The settings of the clock service, kept in EspiritRelojServices.xml: the device and how to
''' reach it, the polling interval, whether the device log is cleared after reading, the web
''' service that receives the punches and the folders for backups and attendance files.
''' </summary>
Public Class RelojServiceConfiguracionEntityObject
    Public Property DeviceId As String = String.Empty
    Public Property DeviceDescription As String = String.Empty
    Public Property DeviceIP As String = String.Empty
    Public Property DevicePort As String = String.Empty
    Public Property DeviceType As String = String.Empty
    Public Property TimerInteval As Integer
    Public Property ClearAttendanceLogs As Boolean
    Public Property WebServiceURL As String = String.Empty
    Public Property BackupFileDirectory As String = String.Empty
    Public Property AttendanceFileDirectory As String = String.Empty
End Class
End Namespace
