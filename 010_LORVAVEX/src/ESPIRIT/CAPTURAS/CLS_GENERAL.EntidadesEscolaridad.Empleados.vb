' Runs SQL Server stored procedures for the entity, municipality, schooling and career catalogs,
' and for employee listings, counts, marking and deletion checks. Each database method opens its
' own connection from gCONFIG.CONN_STRING_SIST, builds a StoredProcedure command with named
' parameters, runs it with ExecuteNonQuery or SqlDataAdapter.Fill, and closes everything in
' Finally. Readers hand back the filled DataTable, and writers return 0 or Object Nothing. Where
' the Catch does not rethrow, the error is shown in a MessageBox and the function returns its
' type's default, so callers of those getters must expect Nothing. Calls share no state beyond the
' global configuration and, in ActualizaEntidades, the logged-in user.
Imports System.Data
Imports System.Data.SqlClient


Imports LORVAVEX.ESPIRIT.CAPTURAS

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL


    Public Shared Function GetCatMunicipioByEntidad(ByVal Clave As String) As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Try
            ' The connection is created inside Try so that a bad connection string or an
            ' unreachable server lands in the Catch. In that case conn is still Nothing, which is
            ' why every Finally call uses ?.
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            ' CommandTimeout is in seconds, so 30000 gives the procedure 500 minutes, about eight
            ' hours and twenty minutes, before the client stops waiting. Every method here uses
            ' the same value.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAT_GetMunicipiosByEntidadesFed_"
            'CLAVE_ENTIDAD

            cmd.Parameters.Add("@CLAVE_ENTIDAD", Clave)

            da = New SqlDataAdapter(cmd)
            ' Fill finds the connection already open, so it leaves it open afterwards, and the
            ' Finally block is what closes it.
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            ' The Catch shows the message but does not rethrow. Control then reaches End Function
            ' without a Return, so the caller receives Nothing rather than an empty table.
            MessageBox.Show("CLS_GENERAL.GetCatMunicipioByEntidad : " & ex.Message)
        Finally
            ' Finally runs on both the success and the failure path, after any Return value has
            ' been captured. Each ?. skips an object that was never created because an earlier
            ' step threw.
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    Public Shared Function GetCatEntidades(ByVal Clave As String) As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAT_GetEntidadesFed_"
            'CLAVE_ENTIDAD

            cmd.Parameters.Add("@CLAVE_ENTIDAD", Clave)

            da = New SqlDataAdapter(cmd)
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatEntidades : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' This sends the fields of this instance, not arguments, which is why it is an instance
    ''' method. It returns 0 after success. A failure is shown and then rethrown to the caller.
    ''' </summary>
    Public Function ActualizaEntidades() As Integer

        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAT_ActualizaEntidades_"

            ' _CveEntidad, _Descripcion and _Abreviacion are trimmed, so any of them being Nothing
            ' raises an exception inside the Try. _Porcentaje is sent as it is.
            cmd.Parameters.Add("@CLAVE_ENTIDAD", _CveEntidad.Trim)
            cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
            cmd.Parameters.Add("@ABREVIACION", _Abreviacion.Trim)
            cmd.Parameters.Add("@PORCENTAJE", _Porcentaje)
            ' The login is trimmed too, so gUSUARIO.Login must not be Nothing or the call fails
            ' before the procedure runs.
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

            da = New SqlDataAdapter(cmd)
            ' Fill is what executes the procedure here. Any rows it returns land in tbl, which is
            ' never read, and success is reported as 0.
            da.Fill(tbl)

            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaEntidades : " & ex.Message)
            ' Throw with no argument rethrows the same exception and keeps its original stack
            ' trace for the caller.
            Throw
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Alias that only delegates, so it shares the display-and-return-Nothing handling of
    ''' GetCatalogosEscolaridad.
    ''' </summary>
    Public Function GetCatalogosEscolaridad_() As DataTable
        Return GetCatalogosEscolaridad()
    End Function

    ''' <summary>
    ''' Takes no parameters and returns the schooling catalog table, or Nothing after showing the
    ''' message if connecting or reading fails.
    ''' </summary>
    Public Function GetCatalogosEscolaridad() As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            ' The wait cursor is set before the connection is opened. It is set back to Default
            ' just before the table is returned.
            Cursor.Current = Cursors.WaitCursor
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CAP_GetCatalogosEscolaridad_"

            cmd.ExecuteNonQuery()

            da = New SqlDataAdapter(cmd)
            da.Fill(tbl)

            Cursor.Current = Cursors.Default

            Return tbl

        Catch ex As Exception
            MessageBox.Show("GetCatalogosEscolaridad : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' With no As clause this returns Object, and it always returns Nothing. Errors are shown and
    ''' then rethrown to the caller.
    ''' </summary>
    Public Function InsertCatalogosEscolaridad(ByVal ClaveEscolaridad As String, ByVal NombreEscolaridad As String)
        ' Only a command is needed here because nothing is read back, so no adapter or table is
        ' created.
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand

        Try

            Cursor.Current = Cursors.WaitCursor
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CAP_InsertCatalogosEscolaridad_"

            ' Both values are sent exactly as given, with no trimming.
            cmd.Parameters.Add("@CLAVE_ESCOLARIDAD", ClaveEscolaridad)
            cmd.Parameters.Add("@NOMBRE_ESCOLARIDAD", NombreEscolaridad)
            ' ExecuteNonQuery runs the insert, and its affected-row count is not used.
            cmd.ExecuteNonQuery()

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("InsertCatalogosEscolaridad : " & ex.Message)
            Throw
        Finally
            conn?.Close()
            cmd?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Like InsertCatalogosEscolaridad it has no As clause, so it returns Object Nothing and shows
    ''' then rethrows any error. It differs only in the procedure name.
    ''' </summary>
    Public Function UpdateCatalogosEscolaridad(ByVal ClaveEscolaridad As String, ByVal NombreEscolaridad As String)
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand

        Try

            Cursor.Current = Cursors.WaitCursor
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CAP_UpdateCatalogosEscolaridad_"

            cmd.Parameters.Add("@CLAVE_ESCOLARIDAD", ClaveEscolaridad)
            cmd.Parameters.Add("@NOMBRE_ESCOLARIDAD", NombreEscolaridad)
            ' The count of rows changed is discarded, so an update that matches no key completes
            ' silently.
            cmd.ExecuteNonQuery()

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogosEscolaridad : " & ex.Message)
            Throw
        Finally
            conn?.Close()
            cmd?.Dispose()
            conn?.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Alias that only delegates, so failures still come back as Nothing.
    ''' </summary>
    Public Function GetCatalogosCarreras_() As DataTable
        Return GetCatalogosCarreras()
    End Function

    ''' <summary>
    ''' Same flow as GetCatalogosEscolaridad, applied to the career catalog. It returns the filled
    ''' table, or Nothing after the message.
    ''' </summary>
    Public Function GetCatalogosCarreras() As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            Cursor.Current = Cursors.WaitCursor
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CAP_GetCatalogosCarreras_"

            cmd.ExecuteNonQuery()

            da = New SqlDataAdapter(cmd)
            da.Fill(tbl)

            Cursor.Current = Cursors.Default

            Return tbl

        Catch ex As Exception
            MessageBox.Show("GetCatalogosEscolaridad : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            conn?.Dispose()
            da?.Dispose()
        End Try
    End Function


    Public Function InsertCatalogosCarrera(ByVal ClaveEscolaridad As String, ByVal NombreEscolaridad As String, ByVal LigaEscolaridad As String)
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand

        Try
            Cursor.Current = Cursors.WaitCursor
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CAP_InsertCatalogosCarrera_"

            cmd.Parameters.Add("@CLAVE_CARRERA", ClaveEscolaridad)
            cmd.Parameters.Add("@NOMBRE_CARRERA", NombreEscolaridad)
            cmd.Parameters.Add("@LIGA_ESCOLARIDAD", LigaEscolaridad)
            cmd.ExecuteNonQuery()

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("InsertCatalogosEscolaridad : " & ex.Message)
            Throw
        Finally
            conn?.Close()
            cmd?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Update counterpart of InsertCatalogosCarrera. It takes the same three parameters in the same
    ''' order and has the same Nothing result and show-then-rethrow handling.
    ''' </summary>
    Public Function UpdateCatalogosCarreras(ByVal ClaveCarrera As String, ByVal NombreCarrera As String, ByVal LigaEscolaridad As String)
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand

        Try
            Cursor.Current = Cursors.WaitCursor
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CAP_UpdateCatalogosCarrera_"

            cmd.Parameters.Add("@CLAVE_CARRERA", ClaveCarrera)
            cmd.Parameters.Add("@NOMBRE_CARRERA", NombreCarrera)
            cmd.Parameters.Add("@LIGA_ESCOLARIDAD", LigaEscolaridad)
            cmd.ExecuteNonQuery()

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogosCarreras : " & ex.Message)
            Throw
        Finally
            conn?.Close()
            cmd?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no arguments, so no parameters are added. It returns the procedure's table, or Nothing
    ''' after an error.
    ''' </summary>
    Public Shared Function GetOrigenRecursos() As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Try

            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CAT_GetOrigenRecursos_"

            da = New SqlDataAdapter(cmd)
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetOrigenRecursos : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Both keys are trimmed, so neither may be Nothing. A Nothing key throws, the error is shown,
    ''' and the exception is rethrown.
    ''' </summary>
    Public Shared Function BorraTrabajadorDatosExtras(ByVal CveEmp As String, ByVal CveTrab As String) As Integer

        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dr As SqlDataReader
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            ' As in ActualizaEntidades, the procedure is run through Fill and any result set is
            ' discarded. 0 is therefore the only value a normal exit can produce.
            cmd.CommandText = "sp_CAP_BorraTrabajadorDatosExtras_"

            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)

            da = New SqlDataAdapter(cmd)
            ' A failure here or in the Trim calls above is shown and then rethrown, so the caller
            ' never sees a non-zero code.
            da.Fill(tbl)

            Return 0

        Catch ex As Exception
            MessageBox.Show("BorraTrabajadorDatosExtras : " & ex.Message)
            Throw
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' All five arguments are trimmed before sending, so each must be non-Nothing. A Nothing
    ''' argument throws inside the Try, and because the Catch does not rethrow, the function returns
    ''' Nothing. An empty string is sent as an empty string, and its meaning is left to the
    ''' procedure.
    ''' </summary>
    Public Shared Function GetEmpleadosDocsVarios(ByVal CveEmpresa As String, ByVal FiltroSuc As String, ByVal FiltroDepto As String, ByVal FiltroPersonal As String, ByVal TipoCon As String) As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CON_GetEmpleadosDocsVarios_"

            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@FILTROSUC", FiltroSuc.Trim)
            cmd.Parameters.Add("@FILTRODEPTO", FiltroDepto.Trim)
            cmd.Parameters.Add("@FILTROPERSONAL", FiltroPersonal.Trim)
            cmd.Parameters.Add("@TIPOCON", TipoCon.Trim)

            da = New SqlDataAdapter(cmd)
            ' The shape of the returned table, its columns and row order, comes entirely from
            ' sp_CON_GetEmpleadosDocsVarios_.
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            MessageBox.Show("GetEmpleadosDocsVarios : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows for one trimmed company key, or Nothing after the message on any error.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try

            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_"
            'CVEEMPRESA

            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumuladosEmpresa : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends the company key and the worker key, both trimmed, to sp_GRL_ValidaBorradoFisico_ and
    ''' returns the table it yields. How to read the answer depends on that procedure's columns.
    ''' </summary>
    Public Shared Function ValidaTrabBorradoFisico(ByVal CveEmpresa As String, ByVal CveTrab As String) As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try

            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_GRL_ValidaBorradoFisico_"

            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ValidaTrabBorradoFisico : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The worker key comes first and the company key second, the reverse of
    ''' ValidaTrabBorradoFisico. Both are trimmed before sending.
    ''' </summary>
    Public Shared Function MarcaTrabajadorCalculo(ByVal CveTrabajador As String, ByVal CveEmpresa As String) As Integer
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dr As SqlDataReader
        Try

            'Consulta
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CLS_TRABAJADORES_MarcaTrabajadorCalculo_"
            cmd.Parameters.Add("@CVETRABAJADOR", CveTrabajador.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cmd)
            ' The procedure runs through Fill, and the method returns 0. Because the Catch does
            ' not rethrow, an error also ends with the Integer default, which is 0 as well.
            da.Fill(tbl)

            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.MarcaTrabajadorCalculo : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no filter, so the procedure decides the scope of the count. It returns the table, or
    ''' Nothing after an error.
    ''' </summary>
    Public Shared Function GetNumeroEmpleados() As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CLS_TRABAJADORES_GetNumeroEmpleados_"
            da = New SqlDataAdapter(cmd)
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetNumeroEmpleados : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Company-level variant of GetNumeroEmpleados. It takes one trimmed company key, so a Nothing
    ''' key ends in the message and a Nothing result.
    ''' </summary>
    Public Shared Function GetNumeroEmpleadosEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CLS_TRABAJADORES_GetNumeroEmpleadosEmpresa_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetNumeroEmpleadosEmpresa : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Narrows the count to one company and one branch. Both keys are trimmed, so both must be
    ''' non-Nothing.
    ''' </summary>
    Public Shared Function GetNumeroEmpleadosEmpresaSucursal(ByVal CveEmpresa As String, ByVal CveSucursal As String) As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CLS_TRABAJADORES_GetNumeroEmpleadosEmpresaSucursal_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVESUCURSAL", CveSucursal.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetNumeroEmpleadosEmpresaSucursal : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

    Public Shared Function GetPropiedadesDocumento(ByVal Clave As String) As DataTable
        Dim tbl As New DataTable
        Dim conn As SqlConnection
        Dim SQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter

        Try

            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure


            cmd.CommandText = "sp_CLS_CATALOGOS_GetPropiedadesDocumento_"
            cmd.Parameters.Add("@CLAVE", Clave)

            da = New SqlDataAdapter(cmd)
            ' The returned table holds whatever columns sp_CLS_CATALOGOS_GetPropiedadesDocumento_
            ' produces for the key. A key with no match gives a table with no rows, not Nothing.
            da.Fill(tbl)

            Return tbl

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetPropiedadesDocumento : " & ex.Message)
        Finally
            conn?.Close()
            cmd?.Dispose()
            tbl.Dispose()
            da?.Dispose()
            conn?.Dispose()
        End Try
    End Function

End Class

End Namespace
