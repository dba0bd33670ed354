' Keeps the clock service's settings in EspiritRelojServices.xml, next to the entry assembly, and
' converts them to and from RelojServiceConfiguracionEntityObject. Loading creates the file from
' the entity's defaults when it is missing, reads it into a DataSet, adds the columns that older
' files lack through ValidateNewColumns, and maps the first row to the entity. Saving rebuilds the
' table shape from GetConfigurationTableStructure, writes one row and overwrites the file.
' Failures are not thrown to the caller: they go to the Application event log under the source
' "Espirit", and the method returns Nothing or -1.
Imports System.Data.SqlClient
Imports System.Reflection
Imports LORVAVEX.ESPIRIT.Layers.Entities
Imports LORVAVEX.ESPIRIT.Layers.Utilities
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace Data
Public Class RelojServiceConfiguracionDataObject

#Region "Declarations"

    ''' <summary>
    ''' Worked out once per instance from the entry assembly's folder, and every read and write in
    ''' this class uses this path.
    ''' </summary>
    Private configurationFile As String = String.Format("{0}\EspiritRelojServices.xml", IO.Path.GetDirectoryName(Assembly.GetEntryAssembly.Location))

#End Region

#Region "Functions and Methods"

    ''' <summary>
    ''' Returns Nothing when the file cannot be read or holds no table. When the table has no rows,
    ''' it returns an entity holding its constructor defaults.
    ''' </summary>
    Public Function LoadConfigurationService() As RelojServiceConfiguracionEntityObject
        Try
            If IO.File.Exists(configurationFile) = False Then CreateConfigurationFile(configurationFile)
            Dim ConfigurationDataSet As New DataSet("Configuracion")
            ' The file is written without a schema, so ReadXml infers the columns and the values
            ' arrive as text. The assignments below convert each value to its property type, and a
            ' value that cannot convert, such as "abc" for TimerInterval, ends in the logged
            ' error.
            ConfigurationDataSet.ReadXml(configurationFile)
            If ConfigurationDataSet IsNot Nothing AndAlso ConfigurationDataSet.Tables IsNot Nothing AndAlso ConfigurationDataSet.Tables.Count > 0 Then
                Dim ConfigurationDataTable As DataTable = ConfigurationDataSet.Tables(0)
                Dim ConfigurationDataRow As DataRow
                Dim ConfigurationService As New RelojServiceConfiguracionEntityObject

                ' ValidateNewColumns writes into Rows(0), so it must run after the row-count
                ' check.
                If ConfigurationDataTable IsNot Nothing AndAlso ConfigurationDataTable.Rows.Count > 0 Then
                    'Here we try to add columns that didn't exist in previous
                    'xml configuration for REC_SERVICE_CONFIG
                    ValidateNewColumns(ConfigurationDataTable, ConfigurationService)
                    ' Only the first row is read, and any further rows in the file are ignored.
                    ConfigurationDataRow = ConfigurationDataTable.Rows(0)
                    ConfigurationService.DeviceId = ConfigurationDataRow("DeviceID")
                    ConfigurationService.DeviceDescription = ConfigurationDataRow("DeviceDescription")
                    ConfigurationService.DeviceIP = ConfigurationDataRow("DeviceIP")
                    ConfigurationService.DevicePort = ConfigurationDataRow("DevicePort")
                    ConfigurationService.DeviceType = ConfigurationDataRow("DeviceType")
                    ConfigurationService.TimerInteval = ConfigurationDataRow("TimerInterval")
                    ConfigurationService.ClearAttendanceLogs = ConfigurationDataRow("ClearLogs")
                    ConfigurationService.WebServiceURL = ConfigurationDataRow("WebServiceURL")
                    ConfigurationService.BackupFileDirectory = ConfigurationDataRow("BackupFileDirectory")
                    ConfigurationService.AttendanceFileDirectory = ConfigurationDataRow("AttendanceFileDirectory")
                End If
                Return ConfigurationService
            End If
        Catch ex As Exception
            MyErrorLogger.WriteToEventLog(String.Format("EspiritReloj error en carga de configuración: {0}", ex.Message), "Espirit", EventLogEntryType.Error, "Application")
        End Try
    End Function

    ''' <summary>
    ''' Writes a single row and replaces everything the file held before. The result is 0 on
    ''' success, which is the function's default value, and -1 when writing fails.
    ''' </summary>
    Public Function SaveConfigurationService(RelojServiceConfiguracionInfo As RelojServiceConfiguracionEntityObject) As Integer
        Try
            Dim ConfigurationDataTable As DataTable = GetConfigurationTableStructure()
            Dim ConfigurationDataRow As DataRow = ConfigurationDataTable.NewRow

            ConfigurationDataRow("DeviceID") = RelojServiceConfiguracionInfo.DeviceId
            ConfigurationDataRow("DeviceDescription") = RelojServiceConfiguracionInfo.DeviceDescription
            ConfigurationDataRow("DeviceIP") = RelojServiceConfiguracionInfo.DeviceIP
            ConfigurationDataRow("DevicePort") = RelojServiceConfiguracionInfo.DevicePort
            ConfigurationDataRow("DeviceType") = RelojServiceConfiguracionInfo.DeviceType
            ConfigurationDataRow("TimerInterval") = RelojServiceConfiguracionInfo.TimerInteval
            ConfigurationDataRow("ClearLogs") = RelojServiceConfiguracionInfo.ClearAttendanceLogs
            ConfigurationDataRow("WebServiceURL") = RelojServiceConfiguracionInfo.WebServiceURL
            ConfigurationDataRow("BackupFileDirectory") = RelojServiceConfiguracionInfo.BackupFileDirectory
            ConfigurationDataRow("AttendanceFileDirectory") = RelojServiceConfiguracionInfo.AttendanceFileDirectory
            ConfigurationDataTable.Rows.Add(ConfigurationDataRow)
            ConfigurationDataTable.WriteXml(configurationFile)
        Catch ex As Exception
            MyErrorLogger.WriteToEventLog(String.Format("EspiritReloj error al guardar configuración: {0}", ex.Message), "Espirit", EventLogEntryType.Error, "Application")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Fills the row from a freshly built entity, so the first load after creation reads back the
    ''' entity's default values.
    ''' </summary>
    Private Sub CreateConfigurationFile(ConfigurationFileName As String)
        Dim ConfigurationService As New RelojServiceConfiguracionEntityObject
        Dim ConfigurationDataTable As DataTable = GetConfigurationTableStructure()
        Dim ConfigurationDataRow As DataRow = ConfigurationDataTable.NewRow

        ConfigurationDataRow("DeviceID") = ConfigurationService.DeviceId
        ConfigurationDataRow("DeviceDescription") = ConfigurationService.DeviceDescription
        ConfigurationDataRow("DeviceIP") = ConfigurationService.DeviceIP
        ConfigurationDataRow("DevicePort") = ConfigurationService.DevicePort
        ConfigurationDataRow("DeviceType") = ConfigurationService.DeviceType
        ConfigurationDataRow("TimerInterval") = ConfigurationService.TimerInteval
        ConfigurationDataRow("ClearLogs") = ConfigurationService.ClearAttendanceLogs
        ConfigurationDataRow("WebServiceURL") = ConfigurationService.WebServiceURL
        ConfigurationDataRow("BackupFileDirectory") = ConfigurationService.BackupFileDirectory
        ConfigurationDataRow("AttendanceFileDirectory") = ConfigurationService.AttendanceFileDirectory
        ConfigurationDataTable.Rows.Add(ConfigurationDataRow)
        ConfigurationDataTable.WriteXml(configurationFile)
    End Sub

    ''' <summary>
    ''' These column names must match the names LoadConfigurationService reads, and renaming one
    ''' side alone breaks loading. TimerInterval and ClearLogs are typed, so a value that cannot
    ''' convert fails when it is assigned to the row.
    ''' </summary>
    Private Function GetConfigurationTableStructure() As DataTable
        Dim ConfigurationDataTable As New DataTable("Configuration")

        ConfigurationDataTable.Columns.Add(New DataColumn("DeviceID", GetType(String)))
        ConfigurationDataTable.Columns.Add(New DataColumn("DeviceDescription", GetType(String)))
        ConfigurationDataTable.Columns.Add(New DataColumn("DeviceIP", GetType(String)))
        ConfigurationDataTable.Columns.Add(New DataColumn("DevicePort", GetType(String)))
        ConfigurationDataTable.Columns.Add(New DataColumn("DeviceType", GetType(String)))
        ConfigurationDataTable.Columns.Add(New DataColumn("TimerInterval", GetType(Int32)))
        ConfigurationDataTable.Columns.Add(New DataColumn("ClearLogs", GetType(Boolean)))
        ConfigurationDataTable.Columns.Add(New DataColumn("WebServiceURL", GetType(String)))
        ConfigurationDataTable.Columns.Add(New DataColumn("BackupFileDirectory", GetType(String)))
        ConfigurationDataTable.Columns.Add(New DataColumn("AttendanceFileDirectory", GetType(String)))
        Return ConfigurationDataTable
    End Function

    ''' <summary>
    ''' Upgrades files written before DeviceType or ClearLogs existed. A missing column is added to
    ''' the loaded table and filled from the fresh entity's default, so the mapping that follows
    ''' finds it. Only these two columns are added this way, and a file lacking any other expected
    ''' column still fails during loading.
    ''' </summary>
    Private Sub ValidateNewColumns(ByRef DataSource As DataTable, ConfiguracionInfo As RelojServiceConfiguracionEntityObject)
        'Here we verify new column DeviceType in Configuration Table
        If DataSource.Columns.Contains("DeviceType") = False Then
            DataSource.Columns.Add("DeviceType", GetType(String))
            DataSource.Rows(0)("DeviceType") = ConfiguracionInfo.DeviceType
        End If
        'Here we verify new column ClearLogs in Configuration Table
        If DataSource.Columns.Contains("ClearLogs") = False Then
            DataSource.Columns.Add("ClearLogs", GetType(Boolean))
            DataSource.Rows(0)("ClearLogs") = ConfiguracionInfo.ClearAttendanceLogs
        End If
    End Sub

#End Region

End Class
End Namespace
