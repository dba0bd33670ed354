Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.CONSOFT.CoreFoundation.eBook.DataLayer

Namespace DataLayer

    ''' <summary>
    ''' CLS_CHKEspiritDAL Data Access Layer: the installer's updates of the fixed tables.
    ''' </summary>
    Public Class CLS_CHKEspiritDAL

        ''' <summary>
        ''' The fields added to fixed tables after their books were made, which the programs read:
        ''' table, then its fields.
        ''' </summary>
        Private Shared ReadOnly CamposNuevos As String()() = {
            New String() {"dbENC102", "CLAVE_GRUPO", "CLAVE_EMPRESA"},
            New String() {"dbENC2", "CLAVE_EMPRESA", "CVE_CATEGORIA"},
            New String() {"dbENC4", "CLAVE_EMPRESA"},
            New String() {"dbENC5", "CLAVE_EMPRESA", "CLAVE_DEPTO"},
            New String() {"dbENC46", "CLAVE_EMPRESA", "CATEGORIA"},
            New String() {"dbDET46", "FECHA_PAGO", "EJERCICIO"},
            New String() {"dbENC73", "BANCO"},
            New String() {"dbENC76", "CVE_INSTITUTO"},
            New String() {"dbENC194", "porcentaje", "PAIS", "PAIS_SAT"}}

        ''' <summary>
        ''' Adds to each fixed table that exists the new fields it lacks.
        ''' </summary>
        Public Sub ActualizaTablasCamposEspirit()
            Try
                Dim maestra As New CLS_MAESTRA
                For Each tabla As String() In CamposNuevos
                    If maestra.GetColumns(tabla(0)) Is Nothing Then Continue For
                    maestra.VerifyTable(tabla(0), tabla.Skip(1).Select(Function(c) New CLS_Template_Fields With {
                        .FieldName = c, .FieldType = If(c.StartsWith("FECHA"), "FECHA", If(c = "EJERCICIO" OrElse c = "porcentaje", "NUMERO", "TEXTO")), .Length = 20}))
                Next
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CHKEspiritDAL.ActualizaTablasCamposEspirit: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

        ''' <summary>
        ''' Sets the current folio of the book's block (dbCONF_BLOQ, CVE_BLOQ = the book's number) to
        ''' the last document of its header table dbENC&lt;number&gt;.
        ''' </summary>
        Public Sub Actualiza_FOL_ACT(ByVal BookNumber As String)
            Try
                Dim ultimo As Object = SqlHelper.ExecuteScalar(String.Format("SELECT MAX(NUM_DOC) FROM dbENC{0}", CInt(BookNumber)), CONFIG.SystemConnectionString)
                Using cn As New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                    Dim cm As New SqlClient.SqlCommand("UPDATE dbCONF_BLOQ SET FOL_ACT = @FOL_ACT WHERE CVE_BLOQ = @CVE_BLOQ", cn)
                    cm.Parameters.AddWithValue("@FOL_ACT", If(ultimo Is Nothing OrElse IsDBNull(ultimo), 0, CInt(ultimo)))
                    cm.Parameters.AddWithValue("@CVE_BLOQ", CInt(BookNumber))
                    cn.Open()
                    cm.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CHKEspiritDAL.Actualiza_FOL_ACT: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Sub

    End Class
End Namespace
