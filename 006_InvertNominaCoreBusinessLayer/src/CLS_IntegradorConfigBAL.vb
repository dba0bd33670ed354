Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.DataLayer

Namespace Global.LORVAVEX.EVRERA.BusinessLayer
    ''' <summary>The configuration tables of the integrator, one per entity.</summary>
    Public Class CLS_IntegradorConfigBAL
        ''' <summary>The rows of the entity's configuration table, which is created where missing.</summary>
        Public Function GetEntityObject(ByVal EntityName As String) As DataTable
            Dim maestra As New CLS_MAESTRA
            maestra.VerifyTable(EntityName, New List(Of LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields))
            Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}]", EntityName), maestra.ConnectionString)
        End Function
    End Class
End Namespace
