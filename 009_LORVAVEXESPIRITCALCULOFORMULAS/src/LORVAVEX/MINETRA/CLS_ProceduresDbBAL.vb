Imports LORVAVEX.PROCNASA.DataAccess

' The eBook framework's registers that the calculation through procedures (CLS_NOMINA_BASE_SQL) reads;
' written here because this part alone uses them.
Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
    ''' <summary>A registered stored procedure: its id and its name (without the usp_ that the callers add).</summary>
    Public Class CLS_ProceduresDbInfo
        Public Property Id As Integer
        Public Property Name As String = ""
    End Class
End Namespace

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
    ''' <summary>The register of stored procedures (dbPROCEDURESDB).</summary>
    Public Class CLS_ProceduresDbBAL
        ''' <summary>The procedure of the id (an empty one when none is registered under it).</summary>
        Public Function GetEntityObjects(ByVal Id As Integer) As EntityObjects.InternalBooks.CLS_ProceduresDbInfo
            Dim dt As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_ProceduresDb_GetEntityObject", New Hashtable From {{"@ID", Id}}, CONFIG.SystemConnectionString)
            Dim Info As New EntityObjects.InternalBooks.CLS_ProceduresDbInfo With {.Id = Id}
            If dt.Rows.Count > 0 Then Info.Name = Convert.ToString(dt.Rows(0)("NAME")).Trim
            Return Info
        End Function
    End Class

    ''' <summary>The programs' parameters; the calculation makes one and reads nothing from it.</summary>
    Public Class CLS_ProgramParametersBAL
    End Class
End Namespace
