' Runs SQL Server stored procedures that read, check and update department, position,
' position-group and replica records. Instance methods take their values from this class's fields,
' such as _CveEmpresa, _CveDepartamento and _CvePuesto, so callers set those fields before
' calling. Shared methods take their keys as arguments and need no instance. Every method follows
' one path: it opens its own connection from gCONFIG.CONN_STRING_SIST, builds a StoredProcedure
' command with trimmed parameters, fills a DataTable through a SqlDataAdapter, reads or returns
' that table, and closes and disposes everything in Finally. On an error each method shows a
' message box, and then either rethrows or returns the default value of its return type.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

    ''' <summary>
    ''' Sends the department values held on this instance to sp_CAT_ActualizaDeptos_. Every string
    ''' field it reads must be set first, because a field left as Nothing makes Trim throw, and that
    ''' error is shown and rethrown.
    ''' </summary>
    Public Function ActualizaDepartamentos() As Integer
        'ESTA FUNCION NOS SIRVE PARA ACTUALIZAR LOS DATOS
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            ' Each call opens its own connection instead of sharing one, so no connection state
            ' carries from one method call to the next.
            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            ' CommandTimeout is counted in seconds, so 30000 lets the procedure run about 8.3
            ' hours (30000 / 3600) before the client stops waiting.
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_ActualizaDeptos_"

            ' Each string value is trimmed before it is sent, so "D01  " and "D01" reach the
            ' procedure as the same key. Parameters.Add with a name and a value infers the SQL
            ' type from the value's .NET type.
            cmdTmp.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            cmdTmp.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim())
            cmdTmp.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            cmdTmp.Parameters.Add("@CUENTA", _Cuenta.Trim())
            cmdTmp.Parameters.Add("@CCOSTO", _CveCentroCosto.Trim())
            cmdTmp.Parameters.Add("@USUARIO", _Usuario.Trim())
            cmdTmp.Parameters.Add("@CVEJEFE", _ClaveJefe.Trim())
            cmdTmp.Parameters.Add("@APLCAREL", _AplicaRel.Trim())
            cmdTmp.Parameters.Add("@JEFEANT", _ClaveAnterior.Trim())
            cmdTmp.Parameters.Add("@CLAVE_DIVISION", _CveDivision.Trim())
            cmdTmp.Parameters.Add("@CVECONCEPTOS", _CveConceptos.Trim())
            ' _FactorSD is sent without Trim, so its SQL type follows whatever type the field
            ' holds.
            cmdTmp.Parameters.Add("@FACTOR_SD", _FactorSD)
            cmdTmp.Parameters.Add("@CVE_CATEGORIA", _CveCategoriaDepto.Trim)

            ' Fill runs the procedure and loads any result set it returns. When an update returns
            ' no rows, the table just stays empty, and this method does not read it.
            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)
            ' Errors are shown in the message box and then rethrown, so a return value of 0
            ' means the procedure ran.
            Return 0
        Catch ex As Exception
            ' The text names the class and method, so the user can see which call failed. Throw
            ' with no argument passes the same exception on with its original stack trace.
            MessageBox.Show("CLS_GENERAL.ActualizaDepartamentos : " & ex.Message)
            Throw
        Finally
            ' This block runs on success and on failure alike. With SqlClient's default pooling,
            ' Close hands the physical connection back to the pool.
            Cnn.Close()
            ' cmdTmp and adpTmp are still Nothing if the exception came before they were created,
            ' which is why they are tested first.
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls sp_CAT_BorraDepartamento_ with company and department keys given as arguments rather
    ''' than the instance fields, and turns the procedure's reply into a Boolean.
    ''' </summary>
    Public Function BorraDepartamentos(ByVal CveEmp As String, ByVal CveDepto As String) As Boolean
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_BorraDepartamento_"

            ' As in the method above, the company key is sent as @CLAVE_COMPANIA, and each name
            ' must match the procedure's own parameter declaration.
            cmdTmp.Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim())
            cmdTmp.Parameters.Add("@CLAVE_DEPTO", CveDepto.Trim())

            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            ' The Rows.Count test guards Rows(0), which would throw on an empty result.
            If Not tbTmp Is Nothing AndAlso tbTmp.Rows.Count > 0 Then
                ' The result is True only when the first row's EXISTE_REGISTRO is "SI". No rows or
                ' another value leaves the Boolean default of False; an error is rethrown.
                BorraDepartamentos = IIf(tbTmp.Rows(0)("EXISTE_REGISTRO") = "SI", True, False)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraDepartamentos : " & ex.Message)
            Throw
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A Shared check that asks sp_CAT_ValidaExisteTrabReplica_ about a company and position pair
    ''' and turns the EXISTE column into a Boolean.
    ''' </summary>
    Public Shared Function ValidaExisteTrabReplica(ByVal CveEmp As String, ByVal CvePue As String) As Boolean
        'ESTA FUNCION SE UTILIZA PARA SABER SI EXISTE EL TRABAJADOS EN LA RELACION DE SALARIOS DIGITADA
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_ValidaExisteTrabReplica_"

            ' These replica procedures take @CLAVE_EMPRESA where the department procedures take
            ' @CLAVE_COMPANIA, so a renamed parameter must follow each procedure separately.
            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim())

            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            If Not tbTmp Is Nothing AndAlso tbTmp.Rows.Count > 0 Then
                ' The result is True only when the first row's EXISTE is "SI". No rows gives
                ' False; a failed check is shown and rethrown.
                ValidaExisteTrabReplica = IIf(tbTmp.Rows(0)("EXISTE") = "SI", True, False)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ValidaExisteTrabReplica : " & ex.Message)
            Throw
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Has the same shape as ValidaExisteTrabReplica but calls
    ''' sp_CAT_ValidaExisteCatPuestoReplica_. Both compare the text of EXISTE with "SI", so any
    ''' other reply text from the procedure, such as "NO", gives False.
    ''' </summary>
    Public Shared Function ValidaExisteCatPuestoReplica_(ByVal CveEmp As String, ByVal CvePue As String) As Boolean
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_ValidaExisteCatPuestoReplica_"


            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim())

            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            ' Only the first row is read; any further rows the procedure returns do not affect the
            ' answer.
            If Not tbTmp Is Nothing AndAlso tbTmp.Rows.Count > 0 Then
                ' The result is True only when the first row's EXISTE is "SI". No rows leaves the
                ' default of False; an error is shown and rethrown.
                ValidaExisteCatPuestoReplica_ = IIf(tbTmp.Rows(0)("EXISTE") = "SI", True, False)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ValidaExisteCatPuestoReplica_ : " & ex.Message)
            Throw
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' A Shared update for a company and position pair that returns the table the procedure fills.
    ''' The user value comes from the global gUSUARIO rather than from an argument or an instance
    ''' field.
    ''' </summary>
    Public Shared Function ActualizaCatPuestoReplica_(ByVal CveEmp As String, ByVal CvePue As String) As DataTable
        'ESTA FUNCION NOS SIRVE PARA ACTUALIZAR LOS DATOS MARCA REHABILITADA
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_ActualizaCatPuestoReplica_"
            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim())
            ' The login is read when the method runs, so the procedure receives whichever login
            ' gUSUARIO holds at that moment.
            cmdTmp.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim())

            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            ' Assigning to the function name sets the return value without leaving, so the Finally
            ' block still runs before the table reaches the caller.
            ActualizaCatPuestoReplica_ = tbTmp
        Catch ex As Exception
            ' There is no Throw here. After the message the function ends with its return value
            ' never assigned, so the caller gets Nothing and must test for it before reading rows.
            MessageBox.Show("CLS_GENERAL.ActualizaCatPuestoReplica_ : " & ex.Message)
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try

    End Function

    Public Shared Function ActualizaRelReplica_(ByVal CveEmp As String, ByVal CvePue As String, ByVal CveCat As String, ByVal Opera As String) As DataTable
        'ESTA FUNCION NOS SIRVE PARA ACTUALIZAR LOS DATOS MARCA REHABILITADA
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_ActualizaRelReplica_"
            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim())
            cmdTmp.Parameters.Add("@CLAVE_CATEGORIA", CveCat.Trim())
            cmdTmp.Parameters.Add("@OPERACION", Opera.Trim())

            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            ' Whatever result set the procedure returns becomes the table handed back, and that
            ' table can have zero rows.
            adpTmp.Fill(tbTmp)

            ActualizaRelReplica_ = tbTmp
        Catch ex As Exception
            ' As in the other table-returning methods, an error is shown and not rethrown, so the
            ' result is Nothing.
            MessageBox.Show("CLS_GENERAL.ActualizaRelReplica_ : " & ex.Message)
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A Shared read that returns the whole result of sp_CAT_GetPuestosUnico_ for one company and
    ''' position. An empty table means the procedure found nothing, while Nothing means the call
    ''' failed.
    ''' </summary>
    Public Shared Function GetCatPuestosUnico(ByVal CveEmp As String, ByVal CvePue As String) As DataTable
        'ESTA FUNCION NOS SIRVE PARA EXTRAER LOS DATOS 
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try
            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_GetPuestosUnico_"
            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim())
            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            GetCatPuestosUnico = tbTmp
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPuestosUnico : " & ex.Message)
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A Shared read of sp_CAT_GetRelMarcaReplica_ for a company and position, which returns the
    ''' table as it comes back.
    ''' </summary>
    Public Shared Function GetRelMarcaReplica(ByVal CveEmp As String, ByVal CvePue As String) As DataTable
        'ESTA FUNCION NOS SIRVE PARA EXTRAER LOS DATOS 
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try
            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_GetRelMarcaReplica_"
            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", CvePue.Trim())
            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            ' The returned table can have zero rows, so callers check Rows.Count before indexing
            ' into it.
            GetRelMarcaReplica = tbTmp
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetRelMarcaReplica : " & ex.Message)
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' A Shared read that adds a department key to the company and position keys. A Nothing
    ''' argument makes Trim throw before the query runs, which ends in the message and a Nothing
    ''' result.
    ''' </summary>
    Public Shared Function GetCatPuestos(ByVal ClaveEmp As String, ByVal ClaveDepto As String, ByVal ClavePuesto As String) As DataTable
        'ESTA FUNCION NOS SIRVE PARA EXTRAER LOS DATOS 
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try
            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_GetPuestos_"
            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim())
            cmdTmp.Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", ClavePuesto.Trim())
            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            GetCatPuestos = tbTmp
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPuestos : " & ex.Message)
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A Shared lookup that returns only the VALOR column of the first row, converted to a String.
    ''' </summary>
    Public Shared Function GetCatPuestosBuscaReferencias(ByVal ClaveEmp As String, ByVal ClaveDepto As String, ByVal ClavePuesto As String) As String
        'ESTA FUNCION NOS SIRVE PARA EXTRAER LOS DATOS 
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try
            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_GetPuestosBuscaReferencias_"
            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim())
            cmdTmp.Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", ClavePuesto.Trim())
            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            ' If the result has no rows, Rows(0) throws. If VALOR is DBNull, the conversion to
            ' String throws. Either way the message is shown and the function returns Nothing.
            GetCatPuestosBuscaReferencias = tbTmp.Rows(0).Item("VALOR")
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatPuestosBuscaReferencias : " & ex.Message)
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A Shared read that needs only the company key and returns the full result of
    ''' sp_CAT_GetTipoFacPuestos_.
    ''' </summary>
    Public Shared Function GetCatTipoFactor(ByVal ClaveEmp As String) As DataTable
        'ESTA FUNCION NOS SIRVE PARA EXTRAER LOS DATOS 
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try
            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_GetTipoFacPuestos_"
            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim())
            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            ' An empty table is a valid result here, and Nothing is returned only after an error
            ' message.
            GetCatTipoFactor = tbTmp
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatTipoFactor : " & ex.Message)
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends every position field held on this instance, including the department keys, to
    ''' sp_CAT_ActualizaPuestos_. Errors are rethrown after the message, so a returned 0 means the
    ''' procedure ran.
    ''' </summary>
    Public Function ActualizaPuestos() As Integer
        'ESTA FUNCION NOS SIRVE PARA ACTUALIZAR LOS DATOS
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_ActualizaPuestos_"

            ' This procedure takes the company key as @CLAVE_COMPANIA, while the Shared position
            ' methods send @CLAVE_EMPRESA to their procedures.
            cmdTmp.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            cmdTmp.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim())
            cmdTmp.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            cmdTmp.Parameters.Add("@TIPOFACTOR", _TipoFactor.Trim())
            ' _SueldoBase and _Plazas are passed through Trim just like the text fields, so they
            ' are sent as trimmed strings, not numbers.
            cmdTmp.Parameters.Add("@SUELDOBASE", _SueldoBase.Trim())
            cmdTmp.Parameters.Add("@PLAZAS", _Plazas.Trim())
            cmdTmp.Parameters.Add("@CUENTA", _Cuenta.Trim())
            cmdTmp.Parameters.Add("@ACTIVIDAD1", _Actividad1.Trim())
            cmdTmp.Parameters.Add("@ACTIVIDAD2", _Actividad2.Trim())
            ' _CuotaSindical, the _Proy_ fields, the _Vales_ fields and _Tope_SM are sent as they
            ' are, without Trim, so their SQL types follow the types of the fields.
            cmdTmp.Parameters.Add("@COUTASINDICAL", _CuotaSindical)
            cmdTmp.Parameters.Add("@USUARIO", _Usuario.Trim())
            ' _CveDeptoOrigen is sent next to _CveDepartamento, so both must be set. This method
            ' and ActualizaDepartamentos are the ones that send a user value from _Usuario.
            cmdTmp.Parameters.Add("@DEPTO_ORIGEN", _CveDeptoOrigen.Trim())
            cmdTmp.Parameters.Add("@CVEPCUPSTPS", _CveOcupacionSTPS.Trim())
            cmdTmp.Parameters.Add("@PROY_IMPORTE", _Proy_Importe)
            cmdTmp.Parameters.Add("@PROY_DIAS", _Proy_Dias)
            cmdTmp.Parameters.Add("@PROY_HORAS", _Proy_Horas)
            cmdTmp.Parameters.Add("@PROY_PDOM", _Proy_Pdom)
            cmdTmp.Parameters.Add("@PROY_CEXTRA", _Proy_Cextra)
            cmdTmp.Parameters.Add("@CVEPUESTOJERARQUICO", _CvePuestoJerarquico.Trim())
            cmdTmp.Parameters.Add("@VALES_FRECUENCIA", _Vales_Frec)
            cmdTmp.Parameters.Add("@VALES_DIAS", _Vales_dias)
            cmdTmp.Parameters.Add("@VALES_TIPO", _vales_tipo)
            cmdTmp.Parameters.Add("@VALES_IMPORTE", _vales_importe)
            cmdTmp.Parameters.Add("@ACTIVO", _Activo.Trim())
            ' @TOPESM is sent only by this method; ActualizaPuestosUnico leaves it out.
            cmdTmp.Parameters.Add("@TOPESM", _Tope_SM)

            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaPuestos : " & ex.Message)
            Throw
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    Public Function ActualizaPuestosUnico() As Integer
        'ESTA FUNCION NOS SIRVE PARA ACTUALIZAR LOS DATOS
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_ActualizaPuestosUnico_"

            cmdTmp.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim())
            cmdTmp.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            cmdTmp.Parameters.Add("@TIPOFACTOR", _TipoFactor.Trim())
            cmdTmp.Parameters.Add("@SUELDOBASE", _SueldoBase.Trim())
            cmdTmp.Parameters.Add("@PLAZAS", _Plazas.Trim())
            cmdTmp.Parameters.Add("@CUENTA", _Cuenta.Trim())
            cmdTmp.Parameters.Add("@ACTIVIDAD1", _Actividad1.Trim())
            cmdTmp.Parameters.Add("@ACTIVIDAD2", _Actividad2.Trim())
            cmdTmp.Parameters.Add("@COUTASINDICAL", _CuotaSindical)
            ' The user parameter is an empty string literal, so whatever _Usuario holds is not
            ' sent by this method.
            cmdTmp.Parameters.Add("@USUARIO", "")
            cmdTmp.Parameters.Add("@CVEPCUPSTPS", _CveOcupacionSTPS.Trim())
            cmdTmp.Parameters.Add("@PROY_IMPORTE", _Proy_Importe)
            cmdTmp.Parameters.Add("@PROY_DIAS", _Proy_Dias)
            cmdTmp.Parameters.Add("@PROY_HORAS", _Proy_Horas)
            cmdTmp.Parameters.Add("@PROY_PDOM", _Proy_Pdom)
            cmdTmp.Parameters.Add("@PROY_CEXTRA", _Proy_Cextra)
            cmdTmp.Parameters.Add("@CVEPUESTOJERARQUICO", _CvePuestoJerarquico.Trim())
            cmdTmp.Parameters.Add("@VALES_FRECUENCIA", _Vales_Frec)
            cmdTmp.Parameters.Add("@VALES_DIAS", _Vales_dias)
            cmdTmp.Parameters.Add("@VALES_TIPO", _vales_tipo)
            cmdTmp.Parameters.Add("@VALES_IMPORTE", _vales_importe)
            cmdTmp.Parameters.Add("@ACTIVO", _Activo.Trim())
            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)
            ' Return 0 is reached only after Fill succeeds.
            Return 0
        Catch ex As Exception
            ' The error is not rethrown. The function then ends without a Return and yields the
            ' Integer default 0, the same value success returns, so only the message shows the
            ' failure.
            MessageBox.Show("CLS_GENERAL.ActualizaPuestosUnico : " & ex.Message)
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends a position-group record to sp_CAT_ActualizaGrupoPuestos_. The caller picks the
    ''' operation code through Opercion, and the procedure interprets it.
    ''' </summary>
    Public Function ActualizaGrupoPuestos(ByVal Opercion As String) As Integer
        'ESTA FUNCION NOS SIRVE PARA ACTUALIZAR LOS DATOS
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_ActualizaGrupoPuestos_"


            cmdTmp.Parameters.Add("@CLAVE_EMPRESA", _CveEmpresa.Trim())
            ' The group key is read from the same _CvePuesto field the position methods use, so
            ' callers put the group key there before calling.
            cmdTmp.Parameters.Add("@CLAVE_GRUPO", _CvePuesto.Trim())
            cmdTmp.Parameters.Add("@DESCRIPCION", _Descripcion.Trim())
            ' Opercion is trimmed like the keys, so a code with trailing spaces reaches the
            ' procedure without them.
            cmdTmp.Parameters.Add("@OPERACION", Opercion.Trim())

            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)
            Return 0
        Catch ex As Exception
            ' As in ActualizaPuestosUnico, an error is shown and the function then returns 0.
            MessageBox.Show("CLS_GENERAL.ActualizaGrupoPuestos : " & ex.Message)
        Finally
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Uses the instance's company, department and position fields to call
    ''' sp_CAT_BuscaDeptoPuestoByEmpresa_. It returns the text of EXISTE from the first row rather
    ''' than a Boolean, so callers compare that text themselves.
    ''' </summary>
    Public Function BuscaDeptoPuestosByEmpresa() As String
        Dim cmdTmp As SqlClient.SqlCommand
        Dim adpTmp As SqlClient.SqlDataAdapter
        Dim tbTmp As New DataTable
        Dim Cnn As SqlConnection

        Try

            Cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cnn.Open()
            cmdTmp = New SqlClient.SqlCommand()
            cmdTmp.Connection = Cnn
            cmdTmp.CommandTimeout = 30000
            cmdTmp.CommandType = CommandType.StoredProcedure
            cmdTmp.CommandText = "sp_CAT_BuscaDeptoPuestoByEmpresa_"


            ' The three keys must be set on the instance first, because a Nothing field makes Trim
            ' throw into the Catch block.
            cmdTmp.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim())
            cmdTmp.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim())
            cmdTmp.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim())

            adpTmp = New SqlClient.SqlDataAdapter(cmdTmp)
            adpTmp.Fill(tbTmp)

            ' With no rows, Rows(0) throws; a DBNull EXISTE fails the String conversion. Either
            ' way the message appears and the function returns Nothing.
            BuscaDeptoPuestosByEmpresa = tbTmp.Rows(0).Item("EXISTE")
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BuscaDeptoPuestosByEmpresa : " & ex.Message)
        Finally
            ' As in every method here, the connection is closed and the command, table and adapter
            ' are disposed whether or not the lookup succeeded.
            Cnn.Close()
            If cmdTmp IsNot Nothing Then cmdTmp.Dispose()
            tbTmp.Dispose()
            If adpTmp IsNot Nothing Then adpTmp.Dispose()
            Cnn.Dispose()
        End Try
    End Function

End Class
End Namespace
