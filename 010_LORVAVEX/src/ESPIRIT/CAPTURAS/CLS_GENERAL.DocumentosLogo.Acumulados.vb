' Wraps SQL Server stored procedures in one partial class. They cover catalog lookups for document
' properties and assorted documents, the full worker list, a payroll update for a worker leaving,
' company logo storage and retrieval, the payroll receipt message, the IMSS quota catalog, and
' yearly, bimonthly and monthly accumulated amounts per worker. Every method opens its own
' SqlConnection from gCONFIG.CONN_STRING_SIST, runs one stored procedure and closes the connection
' in Finally, so calls share no connection or command and need no particular order. Exceptions do
' not propagate: each Catch shows a MessageBox tagged with the method name, and the caller then
' gets Nothing or the return type's default.
Imports LORVAVEX.ESPIRIT.SEGURIDAD
Imports LORVAVEX.ESPIRIT.SEGURIDAD.MyConstants

Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS


Partial Public Class CLS_GENERAL


#Region "Propiedades Documentos"
    ''' <summary>
    ''' Fetches the document-property rows for one document key and one company. Both keys are
    ''' trimmed before sending, so " ABC " and "ABC" select the same rows. A Nothing key makes Trim
    ''' throw inside Try, which ends in the message box and a Nothing result instead of a query.
    ''' </summary>
    Public Shared Function GetPropiedadesDocumentoByEmpresa(ByVal Clave As String, ByVal CveEmp As String) As DataTable

        ' Tabla is created before Try so that the Finally block can reference it on every path,
        ' including when the connection fails to open.
        Dim Tabla As New DataTable
        Dim Connection As SqlConnection
        Dim Comando As SqlCommand
        Dim da As SqlDataAdapter

        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            Comando = New SqlCommand
            Comando.Connection = Connection
            ' CommandTimeout is measured in seconds, so 30000 lets a procedure run a little over
            ' eight hours before ADO.NET abandons it. Every method in this class uses the same
            ' value.
            Comando.CommandTimeout = 30000
            Comando.CommandType = CommandType.StoredProcedure
            Comando.CommandText = "sp_CLS_CATALOGOS_GetPropiedadesDocumentoByEmpresa_"
            ' The two-argument Parameters.Add takes the value as Object and infers the SQL type
            ' from its .NET type, here a String.
            Comando.Parameters.Add("@CLAVE", Clave.Trim())
            Comando.Parameters.Add("@CVEEMP", CveEmp.Trim())

            da = New SqlClient.SqlDataAdapter(Comando)
            ' The connection is already open, so Fill leaves it open after reading, and the
            ' Finally block is what closes it.
            da.Fill(Tabla)

            Return Tabla

        Catch ex As Exception
            ' The exception is swallowed after the message. Because Catch has no Return, the
            ' function ends with its default result, Nothing, and callers must test for that.
            MessageBox.Show("GetPropiedadesDocumentoByEmpresa : " & ex.Message)
        Finally
            Connection.Close()
            If Comando IsNot Nothing Then Comando.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            Connection.Dispose()
        End Try

    End Function

#End Region

#Region "Catalogo"
    ''' <summary>
    ''' Filters only by type, unlike the company-scoped version below. tipo is sent untrimmed, so
    ''' callers must pass it exactly as the procedure expects, without surrounding spaces.
    ''' </summary>
    Public Shared Function GetCatalogoDocumentosVarios(ByVal tipo As String) As DataTable
        Dim Tabla As New DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim da As SqlDataAdapter
        Try
            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()
            Command = New SqlCommand
            Command.Connection = Connection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "sp_CLS_CATALOGOS_GetCatalogoDocumentosVarios_"
            Command.Parameters.Add("@TIPO", tipo)
            da = New SqlClient.SqlDataAdapter(Command)
            da.Fill(Tabla)
            Return Tabla

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatalogoDocumentosVarios_ : " & ex.Message)
        Finally
            Connection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            Connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Company-scoped variant of GetCatalogoDocumentosVarios. Both the type and the company key are
    ''' trimmed, and a Nothing in either throws inside Try and yields Nothing after the message.
    ''' </summary>
    Public Shared Function GetCatalogoDocumentosVariosByEmpresa(ByVal tipo As String, ByVal CveEmp As String) As DataTable

        Dim Tabla As New DataTable
        Dim Connection As SqlConnection
        Dim Comando As SqlCommand
        Dim da As SqlDataAdapter

        Try
            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            Comando = New SqlCommand
            Comando.Connection = Connection
            Comando.CommandTimeout = 30000
            Comando.CommandType = CommandType.StoredProcedure
            Comando.CommandText = "sp_CLS_CATALOGOS_GetCatalogoDocumentosVariosByEmpresa_"
            Comando.Parameters.Add("@TIPO", tipo.Trim())
            Comando.Parameters.Add("@CVEEMP", CveEmp.Trim())

            da = New SqlClient.SqlDataAdapter(Comando)
            da.Fill(Tabla)

            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDocumentosVariosByEmpresa : " & ex.Message)
        Finally
            Connection.Close()
            If Comando IsNot Nothing Then Comando.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            Connection.Dispose()
        End Try

    End Function
#End Region

#Region "Liberación del sistema"
    ''' <summary>
    ''' Sends no parameters, so nothing passed from here narrows the rows the procedure returns.
    ''' </summary>
    Public Shared Function GetTrabajadoresTodos() As DataTable
        Dim Tabla As New DataTable
        Dim Connection As SqlConnection
        Dim Command As SqlCommand
        Dim da As SqlDataAdapter
        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            Command = New SqlCommand
            Command.Connection = Connection
            Command.CommandTimeout = 30000
            Command.CommandType = CommandType.StoredProcedure
            Command.CommandText = "sp_GRL_GetTrabajadoresTodos_"

            da = New SqlClient.SqlDataAdapter(Command)
            da.Fill(Tabla)

            Return Tabla
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodos : " + ex.Message)
        Finally
            Connection.Close()
            If Command IsNot Nothing Then Command.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            Connection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs the payroll procedure for one worker, passing the worker key, the Operacion code and
    ''' FechaBaja. It returns 1 once the procedure has run without error. If anything throws, the
    ''' message is shown and the Integer default 0 comes back, so 1 versus 0 tells the caller
    ''' whether the call completed.
    ''' </summary>
    Public Shared Function AfectaNominaBaja(ByVal Trabajador As String, ByVal Operacion As Integer, ByVal FechaBaja As Date) As Integer
        Dim Tabla As New DataTable
        Dim Connection As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            cmd = New SqlCommand
            cmd.Connection = Connection
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_AfectaNominaBaja_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Trabajador)
            cmd.Parameters.Add("@OPERACION", Operacion)
            cmd.Parameters.Add("@FECHABAJA", FechaBaja)

            da = New SqlDataAdapter(cmd)
            ' Fill only serves to execute the procedure here; any rows it returns land in Tabla
            ' and are never read.
            da.Fill(Tabla)

            Return 1

        Catch ex As Exception
            MessageBox.Show("AfectaNominaBaja : " + ex.Message)
        Finally
            Connection.Close()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function

#End Region


#Region "Logo"
    ''' <summary>
    ''' Loads the stored logo for a company and branch and decodes it into an Image. It returns
    ''' Nothing when no row comes back, when the logo column is DBNull, or when the bytes are not a
    ''' readable image. A database error also ends in Nothing, but only after the message box.
    ''' </summary>
    Public Function GetLogo(ByVal ClaveCompania As String, ByVal ClaveSucursal As String) As Image
        Dim Tabla As New DataTable
        Dim Connection As SqlConnection
        Dim da As SqlDataAdapter
        Dim cmd As SqlCommand

        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            cmd = New SqlCommand
            cmd.Connection = Connection
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetCompaniaLogoByClave_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania.Trim)
            cmd.Parameters.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)

            ' The row count is checked before Rows(0) so an empty result falls to the Else branch
            ' instead of throwing. IsDBNull must come before the CType because DBNull cannot be
            ' cast to Byte().
            If Tabla.Rows.Count > 0 AndAlso Not IsDBNull(Tabla.Rows(0)("logo")) Then
                Dim data() As Byte = CType(Tabla.Rows(0)("logo"), Byte())

                If data IsNot Nothing Then
                    Try

                        ' Image.FromStream needs its stream to stay readable for as long as the
                        ' image is used, so disposing this MemoryStream here would break later
                        ' drawing of the returned image.
                        Return Image.FromStream(New System.IO.MemoryStream(data))
                    Catch ex As Exception
                        ' Undecodable bytes are treated the same as a missing logo, and this path
                        ' shows no message.
                        Return Nothing
                    End Try
                End If
                Return Nothing
            Else : Return Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("GetLogo : " & ex.Message)
        Finally
            Connection.Close()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function
  
    ''' <summary>
    ''' Reads the whole file into memory and stores it as the logo for the given company and branch,
    ''' together with their trimmed keys and names. When the file does not exist, nothing is sent
    ''' and no message appears. Finally deletes the file if it still exists, whether or not the
    ''' insert succeeded, so callers should pass a file they can afford to lose, such as a temporary
    ''' copy.
    ''' </summary>
    Public Function InsertLogo(ByVal FileName As String, ByVal ClaveCompania As String, ByVal NombreCompania As String, ByVal ClaveSucursal As String, ByVal NombreSucursal As String) As Integer

        Dim Connection As SqlConnection
        Dim cmd As SqlCommand
        Dim fs As IO.FileStream

        Try
            If System.IO.File.Exists(FileName) Then
                Dim chunk() As Byte
                ' The file is read and closed before the connection opens, so the database is
                ' contacted only once the bytes are in memory.
                fs = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
                ' ReDim takes an upper bound, not a length, so the bound is fs.Length - 1 and
                ' chunk holds exactly the bytes of the file.
                ReDim chunk(fs.Length - 1)
                fs.Read(chunk, 0, chunk.Length)
                fs.Close()

                Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                Connection.Open()

                cmd = New SqlCommand
                cmd.Connection = Connection
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAP_InsertCompaniaLogo_ "
                cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania.Trim)
                cmd.Parameters.Add("@nombre_compania", NombreCompania.Trim)
                cmd.Parameters.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
                cmd.Parameters.Add("@nombre_sucursal", NombreSucursal.Trim)

                ' The logo parameter is built with an explicit SqlDbType.Image instead of the
                ' inferring Add overload, so the byte array is sent as that SQL type.
                Dim parm_Logo As SqlParameter = New SqlParameter("@logo", SqlDbType.Image)
                parm_Logo.Value = chunk
                cmd.Parameters.Add(parm_Logo)

                ' ExecuteNonQuery returns an affected-row count, which is discarded here.
                cmd.ExecuteNonQuery()

            End If

        Catch ex As Exception
            MessageBox.Show("InsertLogo : " & ex.Message)
        Finally
            ' Connection and cmd are checked for Nothing because the missing-file path never
            ' creates them.
            If Connection IsNot Nothing Then Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If Connection IsNot Nothing Then Connection.Dispose()
            ' Kill is the Visual Basic file-deletion statement. Because it runs even after a
            ' failed insert, a failed upload also removes the source file.
            If System.IO.File.Exists(FileName) Then Kill(FileName)
        End Try

    End Function

#End Region

#Region "Mensaje recibo Nomina"
    ''' <summary>
    ''' Saves the payroll receipt message for one company by sending the company key untrimmed
    ''' together with the message text.
    ''' </summary>
    Public Function UpdateMensajeRecibo(ByVal Mensaje As String, ByVal ClaveCompania As String, ByVal NombreCompania As String) As Integer

        Dim Connection As SqlConnection
        Dim cmd As SqlCommand
   
        Try
                Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                Connection.Open()

                cmd = New SqlCommand
                cmd.Connection = Connection
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAP_UpdateMensaje_Recibo_Nomina_"
                cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania)
                cmd.Parameters.Add("@mensaje", Mensaje)
                cmd.ExecuteNonQuery()
   
        Catch ex As Exception
            MessageBox.Show("UpdateMensajeRecibo : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the receipt-message rows for one company. The key is sent untrimmed, unlike in the
    ''' logo and company-scoped document lookups.
    ''' </summary>
    Public Shared Function GetCatalogoMensajeRecibos(ByVal CveEmpresa As String) As DataTable

        Dim Tabla As New DataTable
        Dim Connection As SqlConnection
        Dim da As SqlDataAdapter
        Dim cmd As SqlCommand

        Try
            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            cmd = New SqlCommand
            cmd.Connection = Connection
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetMensaje_Recibo_Nomina"
            cmd.Parameters.Add("@CLAVE_COMPANIA", CveEmpresa)
            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)
            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetCatalogoMensajeRecibos : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            Connection.Dispose()
        End Try

    End Function


#End Region

#Region "Catalogo Cuotas IMSS"
    ''' <summary>
    ''' Returns the IMSS quota catalog from a parameterless procedure. Like the other lookups, it
    ''' yields Nothing after a message box if the query fails.
    ''' </summary>
    Public Shared Function GetCatalogoCuotasIMSS() As DataTable

        Dim Tabla As New DataTable
        Dim Connection As SqlConnection
        Dim da As SqlDataAdapter
        Dim cmd As SqlCommand

        Try
            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            cmd = New SqlCommand
            cmd.Connection = Connection
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_CatalogoCuotasIMSS_"
            da = New SqlDataAdapter(cmd)
            da.Fill(Tabla)
            Return Tabla

        Catch ex As Exception
            MessageBox.Show("GetCatalogoCuotasIMSS : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Tabla.Dispose()
            If da IsNot Nothing Then da.Dispose()
            Connection.Dispose()
        End Try

    End Function

#End Region

#Region "Acumulado Anual Trabajador"

    ''' <summary>
    ''' Every accumulated-amount method below passes the same four keys: year, worker key, concept
    ''' key and company key. This one also sends the ANUAL, AGUINALDO, PTU and FINIQUITO amounts.
    ''' Only the company key is trimmed, so the worker and concept keys must arrive already trimmed.
    ''' </summary>
    Public Function UpdateAcumuladoAnualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, _
                                                   ByVal ANUAL As Double, ByVal AGUINALDO As Double, ByVal PTU As Double, ByVal FINIQUITO As Double, ByVal CveEmpresa As String)

        Dim Connection As SqlConnection
        Dim cmd As SqlCommand
   
        Try

                Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                Connection.Open()

                cmd = New SqlCommand
                cmd.Connection = Connection
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAP_UpdateAcumuladoAnualTrabajadorEmpresa_"
                ' ANIO is a String, so its inferred parameter type is text, and the caller is
                ' responsible for how the year is formatted.
                cmd.Parameters.Add("@ANIO", ANIO)
                cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
                cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
                ' Double values make the inferred SQL type float, so the amounts reach the
                ' procedure as binary floating point, not decimal.
                cmd.Parameters.Add("@ANUAL", ANUAL)
                cmd.Parameters.Add("@AGUINALDO", AGUINALDO)
                cmd.Parameters.Add("@PTU", PTU)
                cmd.Parameters.Add("@FINIQUITO", FINIQUITO)
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                ' Nothing is read back from the procedure, so callers learn of a failure only
                ' through the message box.
                cmd.ExecuteNonQuery()
   
        Catch ex As Exception
            MessageBox.Show("UpdateAcumuladoAnualTrabajador : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Removes the yearly amounts selected by the same four keys that update and insert use; no
    ''' amounts are sent.
    ''' </summary>
    Public Function DeleteAcumuladoAnualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, ByVal CveEmpresa As String)

        Dim Connection As SqlConnection
        Dim cmd As SqlCommand
     
        Try

                Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                Connection.Open()

                cmd = New SqlCommand
                cmd.Connection = Connection
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAP_DeleteAcumuladoAnualTrabajadorEmpresa_"
                cmd.Parameters.Add("@ANIO", ANIO)
                cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
                cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                cmd.ExecuteNonQuery()
   
        Catch ex As Exception
            MessageBox.Show("DeleteAcumuladoAnualTrabajador : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes the same arguments as UpdateAcumuladoAnualTrabajador. Nothing here checks whether
    ''' matching data already exists, so choosing between insert and update is up to the caller.
    ''' </summary>
    Public Function InsertAcumuladoAnualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, _
                                                   ByVal ANUAL As Double, ByVal AGUINALDO As Double, ByVal PTU As Double, ByVal FINIQUITO As Double, ByVal CveEmpresa As String)

        Dim Connection As SqlConnection
        Dim cmd As SqlCommand

        Try


                Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                Connection.Open()

                cmd = New SqlCommand
                cmd.Connection = Connection
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAP_InsertAcumuladoAnualTrabajadorEmpresa_"
                cmd.Parameters.Add("@ANIO", ANIO)
                cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
                cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
                cmd.Parameters.Add("@ANUAL", ANUAL)
                cmd.Parameters.Add("@AGUINALDO", AGUINALDO)
                cmd.Parameters.Add("@PTU", PTU)
                cmd.Parameters.Add("@FINIQUITO", FINIQUITO)
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                cmd.ExecuteNonQuery()
   
        Catch ex As Exception
            MessageBox.Show("InsertAcumuladoAnualTrabajador : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function

#End Region

#Region "Acumulado Bimestral"

    ''' <summary>
    ''' Bimonthly counterpart of the yearly update. It sends six amounts, BIMESTRE1 through
    ''' BIMESTRE6, plus the four keys, with only the company key trimmed.
    ''' </summary>
    Public Function UpdateAcumuladoBimestralTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, _
                    ByVal BIMESTRE1 As Double, ByVal BIMESTRE2 As Double, ByVal BIMESTRE3 As Double, ByVal BIMESTRE4 As Double, ByVal BIMESTRE5 As Double, ByVal BIMESTRE6 As Double, ByVal CveEmpresa As String)

        Dim Connection As SqlConnection
        Dim cmd As SqlCommand

        Try

                Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                Connection.Open()

                cmd = New SqlCommand
                cmd.Connection = Connection
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAP_UpdateAcumuladoBimestralTrabajadorEmpresa_"
                cmd.Parameters.Add("@ANIO", ANIO)
                cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
                cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
                ' The six values are bound in order to @BIMESTRE1 through @BIMESTRE6. Since all
                ' six are Double, swapping arguments at the call site silently moves amounts to
                ' the wrong parameter.
                cmd.Parameters.Add("@BIMESTRE1", BIMESTRE1)
                cmd.Parameters.Add("@BIMESTRE2", BIMESTRE2)
                cmd.Parameters.Add("@BIMESTRE3", BIMESTRE3)
                cmd.Parameters.Add("@BIMESTRE4", BIMESTRE4)
                cmd.Parameters.Add("@BIMESTRE5", BIMESTRE5)
                cmd.Parameters.Add("@BIMESTRE6", BIMESTRE6)
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateAcumuladoBimestralTrabajador : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Takes the same argument list as the bimonthly update. As with the yearly pair, nothing here
    ''' decides between insert and update.
    ''' </summary>
    Public Function InsertAcumuladoBimestralTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, _
                    ByVal BIMESTRE1 As Double, ByVal BIMESTRE2 As Double, ByVal BIMESTRE3 As Double, ByVal BIMESTRE4 As Double, ByVal BIMESTRE5 As Double, ByVal BIMESTRE6 As Double, ByVal CveEmpresa As String)

        Dim Connection As SqlConnection
        Dim cmd As SqlCommand

        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            cmd = New SqlCommand
            cmd.Connection = Connection
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_InsertAcumuladoBimestralTrabajadorEmpresa_"
            cmd.Parameters.Add("@ANIO", ANIO)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
            cmd.Parameters.Add("@BIMESTRE1", BIMESTRE1)
            cmd.Parameters.Add("@BIMESTRE2", BIMESTRE2)
            cmd.Parameters.Add("@BIMESTRE3", BIMESTRE3)
            cmd.Parameters.Add("@BIMESTRE4", BIMESTRE4)
            cmd.Parameters.Add("@BIMESTRE5", BIMESTRE5)
            cmd.Parameters.Add("@BIMESTRE6", BIMESTRE6)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertAcumuladoBimestralTrabajador : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the bimonthly amounts matched by year, worker key, concept key and trimmed company
    ''' key; no amounts are sent.
    ''' </summary>
    Public Function DeleteAcumuladoBimestralTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, ByVal CveEmpresa As String)

        Dim Connection As SqlConnection
        Dim cmd As SqlCommand

        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            cmd = New SqlCommand
            cmd.Connection = Connection
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_DeleteAcumuladoBimestralTrabajadorEmpresa_"
            cmd.Parameters.Add("@ANIO", ANIO)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteAcumuladoBimestralTrabajador : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function

#End Region

#Region "Acumulado Mensual"

    ''' <summary>
    ''' Monthly counterpart that sends twelve Double amounts, ENERO through DICIEMBRE, each bound to
    ''' the parameter of the same name. Because the arguments are positional and share one type, a
    ''' misordered call shifts amounts between months without any error.
    ''' </summary>
    Public Function UpdateAcumuladoMensualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, _
                                                  ByVal ENERO As Double, ByVal FEBRERO As Double, ByVal MARZO As Double, _
                                                  ByVal ABRIL As Double, ByVal MAYO As Double, ByVal JUNIO As Double, _
                                                  ByVal JULIO As Double, ByVal AGOSTO As Double, ByVal SEPTIEMBRE As Double, _
                                                  ByVal OCTUBRE As Double, ByVal NOVIEMBRE As Double, ByVal DICIEMBRE As Double, ByVal CveEmpresa As String)

        Dim Connection As SqlConnection
        Dim cmd As SqlCommand

        Try

            Connection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Connection.Open()

            cmd = New SqlCommand
            cmd.Connection = Connection
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_UpdateAcumuladoMensualTrabajadorEmpresa_"
            cmd.Parameters.Add("@ANIO", ANIO)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
            cmd.Parameters.Add("@ENERO", ENERO)
            cmd.Parameters.Add("@FEBRERO", FEBRERO)
            cmd.Parameters.Add("@MARZO", MARZO)
            cmd.Parameters.Add("@ABRIL", ABRIL)
            cmd.Parameters.Add("@MAYO", MAYO)
            cmd.Parameters.Add("@JUNIO", JUNIO)
            cmd.Parameters.Add("@JULIO", JULIO)
            cmd.Parameters.Add("@AGOSTO", AGOSTO)
            cmd.Parameters.Add("@SEPTIEMBRE", SEPTIEMBRE)
            cmd.Parameters.Add("@OCTUBRE", OCTUBRE)
            cmd.Parameters.Add("@NOVIEMBRE", NOVIEMBRE)
            cmd.Parameters.Add("@DICIEMBRE", DICIEMBRE)
            ' As in the other accumulated-amount methods, only the company key is trimmed before
            ' sending.
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.ExecuteNonQuery()
    
        Catch ex As Exception
            MessageBox.Show("UpdateAcumuladoMensualTrabajador : " & ex.Message)
        Finally
            Connection.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.Dispose()
        End Try

    End Function

#End Region


End Class
End Namespace
