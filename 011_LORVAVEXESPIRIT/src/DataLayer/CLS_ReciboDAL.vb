' Reads receipt data through two paths: a stored procedure chosen by report configuration, and a
' single-value query on RECIBOGENERALCONFIG. Both use the instance's ConnectionString, which the
' constructor fills from the global system configuration when that value is not blank.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.EntityObjects
Namespace DataLayer
    Public Class CLS_ReciboDAL

        Private m_ConnectionString As String
        Public Property ConnectionString() As String
            Get
                ConnectionString = m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

        Public Sub New()
            ' A blank global value leaves ConnectionString as Nothing, so the caller has to assign
            ' it before either query runs.
            If Not String.IsNullOrWhiteSpace(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                Me.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Finds the report definition named "GetRecibosTimbrados" and runs its stored procedure
        ''' with the eight filters, dates included, all passed as strings. Returns Nothing when no
        ''' definition is found.
        ''' </summary>
        Public Function GetRecibosTimbrados(Tipo As String, Empresa As String, Sucursal As String, TipoNomina As String, Periodo As String, FechaInicio As String, FechaFinal As String, origen As String) As DataTable
            Try
                Dim BAL As New CLS_ReportBAL
                ' The report lookup and the stored procedure call both run against this instance's
                ' connection string.
                BAL.ConnectionString = Me.ConnectionString

                'Obtener la configuración del reporte
                Dim Config As CLS_ReportInfo = BAL.GetReport("GetRecibosTimbrados")

                If Config IsNot Nothing Then
                    ' Keys carry the @ prefix as parameter names. Hashtable.Add throws on a
                    ' duplicate key, so each name may be added only once.
                    Dim ParameterValues As New Hashtable

                    ParameterValues.Add("@Tipo", Tipo)
                    ParameterValues.Add("@Empresa", Empresa)
                    ParameterValues.Add("@Sucursal", Sucursal)
                    ParameterValues.Add("@TipoNomina", TipoNomina)
                    ParameterValues.Add("@Periodo", Periodo)
                    ParameterValues.Add("@FechaInicio", FechaInicio)
                    ParameterValues.Add("@FechaFinal", FechaFinal)
                    ParameterValues.Add("@ORIGEN", origen)

                    'Ejecutar el SP
                    Return BAL.GetReportTableFromStoredProcedure(Config, ParameterValues)
                End If

                Return Nothing

            Catch ex As Exception
                ' Only the message is carried into the new exception. The original exception type
                ' and stack trace are dropped.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The query has no WHERE clause, so the value comes from whichever row the scalar call
        ''' returns.
        ''' </summary>
        Public Function GetRecibosIdGuardata() As Integer

            Dim sql As String
            Dim valor As Integer

            Try
                sql = String.Format("SELECT idGuardataProject FROM RECIBOGENERALCONFIG").ToString

                ' The scalar result is converted implicitly to Integer. A Nothing result becomes 0
                ' under VB conversion rules.
                valor = SqlHelper.ExecuteScalar(sql, Me.ConnectionString)

                Return valor
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

    End Class
End Namespace
