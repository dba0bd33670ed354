Imports InvertNominaCore.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
    Public Class CLS_InvertConfig_BAL
        ''' <summary>The saved settings (the first row of dbINVERTCONFIG); defaults where none are saved.</summary>
        Public Function GetConfig() As CLS_InvertConfig_INFO
            Dim info As New CLS_InvertConfig_INFO
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT IdProject, Origin, TypeImport, InputPath, OutputPath, MoveFile, ProcessAutomatic, ProcessYear, ProcessMonth, ClavesAT FROM dbINVERTCONFIG", CONFIG.SystemConnectionString)
            If dt.Rows.Count = 0 Then Return info
            Dim r As DataRow = dt.Rows(0)
            info.IdProject = If(IsDBNull(r("IdProject")), 0, CInt(r("IdProject")))
            info.Origin = Convert.ToString(r("Origin"))
            info.TypeImport = Convert.ToString(r("TypeImport"))
            info.InputPath = Convert.ToString(r("InputPath"))
            info.OutputPath = Convert.ToString(r("OutputPath"))
            info.MoveFile = Not IsDBNull(r("MoveFile")) AndAlso Convert.ToBoolean(r("MoveFile"))
            info.ProcessAutomatic = Not IsDBNull(r("ProcessAutomatic")) AndAlso Convert.ToBoolean(r("ProcessAutomatic"))
            info.ProcessYear = If(IsDBNull(r("ProcessYear")), 0, CInt(r("ProcessYear")))
            info.processMonth = If(IsDBNull(r("ProcessMonth")), 0, CInt(r("ProcessMonth")))
            info.ClavesAT = Not IsDBNull(r("ClavesAT")) AndAlso Convert.ToBoolean(r("ClavesAT"))
            Return info
        End Function
    End Class
End Namespace
