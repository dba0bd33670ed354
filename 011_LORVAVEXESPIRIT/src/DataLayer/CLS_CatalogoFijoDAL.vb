Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    ''' <summary>
    ''' Data Access Layer of a fixed catalog table (dbFESTIVOS, dtENTIDADES, ...): its structure is
    ''' made by the stored procedure sp_CreaEstructura_&lt;table&gt;, which leaves an existing table as it is.
    ''' </summary>
    Public MustInherit Class CLS_CatalogoFijoDAL

        Public ReadOnly TableName As String

        Protected Sub New(ByVal TableName As String)
            Me.TableName = TableName
        End Sub

        ''' <summary>
        ''' Creates the catalog table where it is missing.
        ''' </summary>
        Public Sub CreaEstructura()
            Try
                SqlHelper.GetTableFromStoredProcedure(String.Format("sp_CreaEstructura_{0}", TableName), Nothing, CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("{0}.CreaEstructura: {1}", Me.GetType.Name, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

    End Class
End Namespace
