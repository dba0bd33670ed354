' Reads and saves catalog records for branches, cost centers, materials, divisions and
' departments, and runs a few parameter and supervisor lookups, each through a SQL Server stored
' procedure. Each method follows the same path: open a new SqlConnection from
' gCONFIG.CONN_STRING_SIST, build a StoredProcedure SqlCommand, run it through a SqlDataAdapter
' into a DataTable, then close and dispose everything in Finally. Shared Get methods take their
' keys as arguments and return the filled table. Instance Actualiza methods send the object's own
' fields as parameters, and Borra methods return a Boolean read from an EXISTE_REGISTRO column.
' Errors are shown in a MessageBox and not rethrown, so after a failure a caller sees only the
' function's default return value.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL
#Region "Declaraciones"

#End Region

#Region "Catalogo Sucursales"
    ''' <summary>
    ''' Returns the rows the branch procedure yields for a company key and a branch key. Unlike most
    ''' methods here, the keys are passed untrimmed, so any surrounding spaces reach the procedure
    ''' as given. After an error the result is Nothing, so callers should check it before binding or
    ''' reading rows.
    ''' </summary>
    Shared Function GetCatSucursales(ClaveEmp As String, ClaveSuc As String) As DataTable
        ' Created before the Try, so the Finally block always has a table to dispose even when the
        ' connection fails to open.
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            ' Each call opens its own connection. Methods share nothing but the connection string,
            ' so they can be called in any order.
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                ' CommandTimeout is in seconds, so 30000 lets a call wait up to 8 h 20 min (30000
                ' / 3600 ≈ 8.3 h) before a timeout exception reaches the catch. Every method in
                ' this class uses the same value.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetSucursales_"
                ' Add(name, value) infers the SQL type from the .NET type of the value, here
                ' String. The parameter names must match the procedure's declared parameters
                ' exactly.
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
                .Parameters.Add("@CLAVE_SUCURSAL", ClaveSuc)
            End With

            ' Fill runs on an already open connection and leaves it open, so the Finally block has
            ' to close it.
            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            ' The error is shown to the user and swallowed. Control leaves the function without a
            ' Return, so the caller receives Nothing.
            MessageBox.Show("CLS_GENERAL.GetCatSucursales : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no arguments, so the procedure alone decides which rows come back. It uses the same
    ''' open, fill and close path as GetCatSucursales.
    ''' </summary>
    Shared Function GetCatRegPatronalSuc() As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetRegPatronalSuc_"
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatRegPatronal : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Sends the branch held in this instance's fields to the update procedure and returns 0 once
    ''' Fill completes. Every string field below is trimmed, so each must be non-Nothing. Otherwise
    ''' Trim throws a NullReferenceException, and the catch turns it into a message box.
    ''' </summary>
    Public Function ActualizaSucursales() As Integer
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter
        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_ActualizaSucursales_"
                ' Spaces are stripped from both ends before sending, so " 01 " and "01" reach the
                ' procedure as the same key. The update procedures name the company key
                ' @CLAVE_COMPANIA, while the Get procedures use @CLAVE_EMPRESA.
                .Parameters.Add("@CLAVE_COMPANIA", Me._CveEmpresa.Trim)
                .Parameters.Add("@CLAVE_SUCURSAL", Me._CveSucursal.Trim)
                .Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
                .Parameters.Add("@CALLE", Me._Calle.Trim)
                .Parameters.Add("@COLONIA", Me._Colonia.Trim)
                .Parameters.Add("@POBLACION", Me._Poblacion.Trim)
                .Parameters.Add("@MUNICIPIO", Me._Municipio.Trim)
                .Parameters.Add("@ESTADO", Me._Estado.Trim)
                .Parameters.Add("@CP", Me._Cp.Trim)
                .Parameters.Add("@TELEFONO1", Me._Telefono1.Trim)
                .Parameters.Add("@TELEFONO2", Me._Telefono2.Trim)
                .Parameters.Add("@TELEFONO3", Me._Telefono3.Trim)
                .Parameters.Add("@REPRESENTANTE", Me._Representante.Trim)
                .Parameters.Add("@OCUPACION", Me._Ocupacion.Trim)
                .Parameters.Add("@REPRESENTANTE2", Me._Representante2.Trim)
                .Parameters.Add("@OCUPACION2", Me._Ocupacion2.Trim)
                .Parameters.Add("@NUMERO", Me._Numero.Trim)
                .Parameters.Add("@NOMCOMERCIAL", Me._NomComercial.Trim)
                .Parameters.Add("@GERENTE", Me._Gerente.Trim)
                .Parameters.Add("@CUENTA", Me._Cuenta.Trim)
                .Parameters.Add("@REGPAT", Me._CveRegPatronal.Trim)
                .Parameters.Add("@USUARIO", Me._Usuario.Trim)
                ' Field names and parameter names do not always line up, for example _SubCveEmresa
                ' goes as @SUBCLAVE and _IdGuardata as @GUARDATA. When renaming, change both sides
                ' together.
                .Parameters.Add("@SUBCLAVE", Me._SubCveEmresa.Trim)
                .Parameters.Add("@SERIETIMBRADO", Me._Serie_Timbrado.Trim)
                ' This value is not trimmed. It is passed as is, with its SQL type inferred from
                ' the field's .NET type. The same holds for @IDRECIBONET, @IDAUDITANET, @GUARDATA
                ' and @COMMAN below.
                .Parameters.Add("@IDPROYRN", Me._IdProyRn)
                .Parameters.Add("@CVESTPS", Me._CveSTPS.Trim)
                .Parameters.Add("@IDRECIBONET", Me._IdReciboNet)
                .Parameters.Add("@IDAUDITANET", Me._IdAuditaNet)
                .Parameters.Add("@GUARDATA", Me._IdGuardata)
                .Parameters.Add("@COMMAN", Me._ComMan)
            End With

            ' Fill is used here only to execute the procedure. Any rows it returns land in oDT and
            ' are never read.
            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaSucursales : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls the branch delete procedure with the trimmed company and branch keys. It returns True
    ''' only when the first returned row has EXISTE_REGISTRO equal to "SI". Any other value, an
    ''' empty result or an error gives False, Boolean's default. It reads no instance fields, only
    ''' its arguments.
    ''' </summary>
    Function BorraSucursales(CveEmp As String, CveSuc As String) As Boolean
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_BorraSucursales_"
                .Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
                .Parameters.Add("@CLAVE_SUCURSAL", CveSuc.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            ' oDT was created at the top, so it is never Nothing here. The row count check is what
            ' keeps Rows(0) from failing on an empty result.
            If (Not oDT Is Nothing AndAlso oDT.Rows.Count > 0) Then
                ' The column value is compared late-bound, as Object against String. Example: a
                ' first row holding "SI" returns True, and one holding "NO" returns False.
                Return IIf(oDT.Rows(0)("EXISTE_REGISTRO") = "SI", True, False)
            End If

        Catch ex As Exception
            ' Control leaves without a Return, so the caller gets False, the same result as a "NO"
            ' answer.
            MessageBox.Show("CLS_GENERAL.BorraSucursales : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

#End Region

#Region "Parámetros del Ejercicio"
    ''' <summary>
    ''' A parameterless lookup that returns whatever rows sp_GetEjercicioParamsProy_ yields, or
    ''' Nothing after an error. This procedure name has no sp_CAT_ prefix, unlike the catalog
    ''' procedures.
    ''' </summary>
    Shared Function GetEjercicioParamsProy() As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_GetEjercicioParamsProy_"
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("GetEjercicioParamsProy : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function
#End Region

#Region "Parámetros Sucursales"
    ''' <summary>
    ''' Filters only by company key, passed untrimmed, and returns every row the procedure yields
    ''' for that key.
    ''' </summary>
    Shared Function GetCatParametrosSuc(ClaveEmp As String) As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetParametrosSuc_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatParametrosSuc : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function
#End Region

#Region "Parámetros Sucursales"
    ''' <summary>
    ''' Passes a company key and an operation code, both trimmed, so neither may be Nothing. What
    ''' each operation value selects is decided inside the procedure.
    ''' </summary>
    Shared Function GetSucursalesPrm(ClaveEmp As String, Operacion As String) As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                ' The square brackets are SQL Server identifier quoting and name the same
                ' procedure as the unbracketed form.
                .CommandText = "[sp_CAT_GetSucursalesPrm_]"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
                .Parameters.Add("@OPERACION", Operacion.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetSucursalesPrm : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function
#End Region

#Region "Catalogo de Centro de Costos"
    ''' <summary>
    ''' Looks up cost centers by company key and cost-center key. As in GetCatSucursales, both keys
    ''' are passed untrimmed.
    ''' </summary>
    Shared Function GetCatCentroCosto(ClaveEmp As String, ClaveCCosto As String) As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetCentroCosto_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmp)
                .Parameters.Add("@CLAVE_CCOSTO", ClaveCCosto)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatCentroCosto : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves the cost center held in this instance. It reuses the _Descripcion, _Cuenta and
    ''' _Usuario fields that ActualizaSucursales also sends, so those fields must hold cost-center
    ''' values when this method is called. All six values are trimmed and must be non-Nothing.
    ''' </summary>
    Public Function ActualizaCentroCosto() As Integer
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter
        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                ' The update procedure is spelled Ccostos, while the delete uses CentrosCosto.
                ' Each name must match the one in the database.
                .CommandText = "sp_CAT_ActualizaCcostos_"
                .Parameters.Add("@CLAVE_COMPANIA", Me._CveEmpresa.Trim)
                .Parameters.Add("@CLAVE_CCOSTO", Me._CveCentroCosto.Trim)
                .Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
                .Parameters.Add("@CUENTA", Me._Cuenta.Trim)
                .Parameters.Add("@USUARIO", Me._Usuario.Trim)
                .Parameters.Add("@CVEFIDEICOMISO", Me._CveFideicomiso.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaCentroCosto : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

    Function BorraCentroCosto(CveEmp As String, CveCCos As String) As Boolean
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_BorraCentrosCosto_"
                .Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
                .Parameters.Add("@CLAVE_CENTROC", CveCCos.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            If (Not oDT Is Nothing AndAlso oDT.Rows.Count > 0) Then
                ' True only when the first row's EXISTE_REGISTRO is "SI". An empty result falls
                ' through and returns False.
                Return IIf(oDT.Rows(0)("EXISTE_REGISTRO") = "SI", True, False)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraCentroCosto : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

#End Region

#Region "Catalogo de Materiales"
    ''' <summary>
    ''' Looks up materials by the trimmed company and material keys and returns the procedure's
    ''' rows, or Nothing after an error.
    ''' </summary>
    Shared Function GetCatMateriales(ClaveEmp As String, ClaveMateriales As String) As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetMateriales_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
                .Parameters.Add("@CLAVE_MATERIAL", ClaveMateriales.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatDepartamentos : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

    Public Function ActualizaMateriales() As Integer
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter
        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_ActualizaMateriales_"
                .Parameters.Add("@CLAVE", Me._CveMaterial.Trim)
                .Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
                ' _Costo is not trimmed. It is sent with its SQL type inferred from the field's
                ' .NET type.
                .Parameters.Add("@COSTO", Me._Costo)
                .Parameters.Add("@CVEEMPRESA", Me._CveEmpresa.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaDepartamentos : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

#End Region

#Region "Catalogo de Divisiones"
    ''' <summary>
    ''' Looks up divisions by company key and division key. Both are trimmed, so a Nothing argument
    ''' ends in the catch and returns Nothing.
    ''' </summary>
    Shared Function GetCatDivisiones(ClaveEmp As String, ClaveDivision As String) As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetDivisiones_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
                .Parameters.Add("@CLAVE_DIVISION", ClaveDivision.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatDivisiones : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves the division held in this instance using the company, division, description and
    ''' account fields, all trimmed. _Descripcion and _Cuenta are the same fields the other update
    ''' methods send, so set them for the division before calling.
    ''' </summary>
    Public Function ActualizaDivisiones() As Integer
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter
        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_ActualizaDivisiones_"
                .Parameters.Add("@CLAVE_COMPANIA", Me._CveEmpresa.Trim)
                .Parameters.Add("@CLAVE_DIVISION", Me._CveDivision.Trim)
                .Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
                .Parameters.Add("@CUENTA", Me._Cuenta.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return 0
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaDivisiones : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

    Function BorraDivisiones(CveEmp As String, CveDiv As String) As Boolean
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_BorraDivisiones_"
                .Parameters.Add("@CLAVE_COMPANIA", CveEmp.Trim)
                .Parameters.Add("@CLAVE_DIVISION", CveDiv.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            If (Not oDT Is Nothing AndAlso oDT.Rows.Count > 0) Then
                Return IIf(oDT.Rows(0)("EXISTE_REGISTRO") = "SI", True, False)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.BorraDivisiones : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

#End Region

#Region "Generales"
    ''' <summary>
    ''' Looks up departments by the trimmed company and department keys, using the same path and
    ''' failure result as the other Get methods.
    ''' </summary>
    Shared Function GetCatDepartamentos(ClaveEmp As String, ClaveDepto As String) As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetDepartamentos_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
                .Parameters.Add("@CLAVE_DEPTO", ClaveDepto.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatDepartamentos : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Filtered only by the trimmed company key. The rows and columns returned are whatever
    ''' sp_CAT_GetDeptosCCostos_ produces for that company.
    ''' </summary>
    Shared Function GetCatDeptosCCostos(ClaveEmp As String) As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetDeptosCCostos_"
                .Parameters.Add("@CLAVE_EMPRESA", ClaveEmp.Trim)
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatDeptosCCostos : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' No filter is passed, so any narrowing of the rows happens inside the procedure or in the
    ''' caller on the returned table.
    ''' </summary>
    Shared Function GetTrabSupervisores() As DataTable
        Dim oDT As New DataTable
        Dim oSqlConn As SqlConnection
        Dim oSqlce As SqlCommand
        Dim oSqlDa As SqlDataAdapter

        Try
            oSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oSqlConn.Open()
            oSqlce = New SqlCommand
            With oSqlce
                .Connection = oSqlConn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetTrabSupervisores_"
            End With

            oSqlDa = New SqlDataAdapter(oSqlce)
            oSqlDa.Fill(oDT)
            Return oDT

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetTrabSupervisores : " & ex.Message)
        Finally
            oSqlConn.Close()
            If oSqlce IsNot Nothing Then oSqlce.Dispose()
            oDT.Dispose()
            If oSqlDa IsNot Nothing Then oSqlDa.Dispose()
            oSqlConn.Dispose()
        End Try
    End Function

#End Region

End Class
End Namespace
