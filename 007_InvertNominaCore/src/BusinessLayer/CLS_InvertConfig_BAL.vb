' Reads and stores the import settings kept in dbINVERTCONFIG. GetConfig reads them through
' SqlHelper on the system connection and copies each column into CLS_InvertConfig_INFO, while
' SaveConfig replaces the table's content through CLS_Consulta.Execute. Both methods name the same
' ten columns, so a column added to one must be added to the other.
Imports InvertNominaCore.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
    Public Class CLS_InvertConfig_BAL
        ''' <summary>The saved settings (the first row of dbINVERTCONFIG); defaults where none are saved.</summary>
        Public Function GetConfig() As CLS_InvertConfig_INFO
            Dim info As New CLS_InvertConfig_INFO
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT IdProject, Origin, TypeImport, InputPath, OutputPath, MoveFile, ProcessAutomatic, ProcessYear, ProcessMonth, ClavesAT FROM dbINVERTCONFIG", CONFIG.SystemConnectionString)
            ' An empty table returns a new INFO carrying its own defaults rather than failing.
            If dt.Rows.Count = 0 Then Return info
            Dim r As DataRow = dt.Rows(0)
            ' DBNull is tested before CInt, which would throw on it, so a NULL ProcessYear or
            ' ProcessMonth reads as 0.
            info.IdProject = If(IsDBNull(r("IdProject")), 0, CInt(r("IdProject")))
            ' Convert.ToString turns a NULL text column into an empty string instead of throwing.
            info.Origin = Convert.ToString(r("Origin"))
            info.TypeImport = Convert.ToString(r("TypeImport"))
            info.InputPath = Convert.ToString(r("InputPath"))
            info.OutputPath = Convert.ToString(r("OutputPath"))
            ' A NULL flag reads as False, and AndAlso skips the conversion in that case.
            info.MoveFile = Not IsDBNull(r("MoveFile")) AndAlso Convert.ToBoolean(r("MoveFile"))
            info.ProcessAutomatic = Not IsDBNull(r("ProcessAutomatic")) AndAlso Convert.ToBoolean(r("ProcessAutomatic"))
            info.ProcessYear = If(IsDBNull(r("ProcessYear")), 0, CInt(r("ProcessYear")))
            info.processMonth = If(IsDBNull(r("ProcessMonth")), 0, CInt(r("ProcessMonth")))
            info.ClavesAT = Not IsDBNull(r("ClavesAT")) AndAlso Convert.ToBoolean(r("ClavesAT"))
            Return info
        End Function

        ''' <summary>Saves the settings as the only row of dbINVERTCONFIG (the configuration screens AAA and AAF).</summary>
        Public Sub SaveConfig(ByVal Info As CLS_InvertConfig_INFO)
            ' The delete and the insert go out as one command, so the table is left with a single
            ' row; the Boolean settings are written as 1 or 0.
            DataLayer.CLS_Consulta.Execute("DELETE FROM dbINVERTCONFIG; INSERT INTO dbINVERTCONFIG (IdProject, Origin, TypeImport, InputPath, OutputPath, MoveFile, ProcessAutomatic, ProcessYear, ProcessMonth, ClavesAT) " &
                                           "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", Info.IdProject, Info.Origin, Info.TypeImport, Info.InputPath, Info.OutputPath,
                                           If(Info.MoveFile, 1, 0), If(Info.ProcessAutomatic, 1, 0), Info.ProcessYear, Info.processMonth, If(Info.ClavesAT, 1, 0))
        End Sub
    End Class
End Namespace
