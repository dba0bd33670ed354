' Reads and writes settlement requisition headers in the dbREQFINIQUITOS table, and hands each
' header's detail lines to CLS_RequisicionResFiniquitoDAL. The constructor takes its connection
' string from CONFIG and refuses to build the object unless the table exists, so later calls
' assume the table is there. Reads go through SqlHelper.ExecuteDatatable and pass each row to the
' DataRow overload of GetEntityObjects, which also loads that header's detail lines. Writes build
' SQL text with String.Format, escape text with SqlTexto, and read back one scalar through
' SqlHelper.ExecuteScalar: either a new identity or an affected-row count. SetFiniquitoInactive
' switches a row off by clearing activo, which the read methods filter on, while Delete removes
' the header row outright.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports System.Text

Namespace Data
''' <summary>
''' Apart from the connection string, the class keeps no state between calls; each write method
''' creates its own detail DAL instance when it needs one.
''' </summary>
Public Class CLS_RequisicionFiniquitoDAL
    ''' <summary>
    ''' The constructor's existence check, the SELECT statements and the inactivation statement use
    ''' this constant. The INSERT, UPDATE and DELETE scripts spell dbREQFINIQUITOS out literally, so
    ''' renaming the table means changing both places.
    ''' </summary>
    Public Const BookName As String = "dbREQFINIQUITOS"

    Private m_ConnectionString As String
    ''' <summary>
    ''' This can be set after construction to point later queries at another database. The table
    ''' existence check in New has already run against the CONFIG value and is not repeated.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return m_ConnectionString
        End Get
        Set(value As String)
            m_ConnectionString = value
        End Set
    End Property

    Public Sub New()
        ' An empty or missing CONFIG.CONN_STRING_SIST ends construction with an exception before
        ' any database call, so no instance exists without a connection string.
        If Not String.IsNullOrEmpty(CONFIG.CONN_STRING_SIST) Then
            ' The field starts as Nothing on a new instance, so this branch always copies the
            ' configured value here.
            If String.IsNullOrEmpty(m_ConnectionString) Then
                m_ConnectionString = CONFIG.CONN_STRING_SIST
            End If
        Else
            Throw New Exception("No recibí la información de la base de datos")
        End If

        ' This check runs once per instance. Every read and write below relies on the table being
        ' present and does not check again.
        If Not SqlHelper.TableExists(BookName, ConnectionString) Then
            Throw New Exception("No existe la tabla dbREQFINIQUITOS, favor de contactar a su proveedor.")
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the text can sit inside the '...' literals the scripts build;
    ''' for example L'ALBA becomes L''ALBA. Nothing passes through unchanged, and String.Format then
    ''' renders it as an empty string, so a null text property is stored as ''.
    ''' </summary>
    Private Shared Function SqlTexto(ByVal Valor As String) As String
        If Valor Is Nothing Then Return Nothing
        Return Valor.Replace("'", "''")
    End Function

#Region "GetEntityObjects()"
    ''' <summary>
    ''' Maps one dbREQFINIQUITOS row onto a new entity. A DBNull column leaves that property at its
    ''' default value instead of failing. Every read method below calls this for each row, so each
    ''' header returned costs one extra query for its detail lines.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_RequisicionFiniquitoInfo
        Try
            Dim rReq As New CLS_RequisicionFiniquitoInfo
            With rReq
                If Not IsDBNull(Row("ACTIVO")) Then .ACTIVO = Row("ACTIVO")
                ' Text columns are converted with CStr. The other columns are assigned directly
                ' and converted implicitly to whatever type the property has.
                If Not IsDBNull(Row("CALCULADO")) Then .CALCULADO = CStr(Row("CALCULADO"))
                If Not IsDBNull(Row("CHEQUE")) Then .CHEQUE = Row("CHEQUE")
                If Not IsDBNull(Row("CLAVE_CAUSA")) Then .CLAVE_CAUSA = CStr(Row("CLAVE_CAUSA"))
                If Not IsDBNull(Row("CLAVE_CENTRO")) Then .CLAVE_CENTRO = CStr(Row("CLAVE_CENTRO"))
                If Not IsDBNull(Row("CLAVE_COMPANIA")) Then .CLAVE_COMPANIA = CStr(Row("CLAVE_COMPANIA"))
                If Not IsDBNull(Row("CLAVE_DEPTO")) Then .CLAVE_DEPTO = CStr(Row("CLAVE_DEPTO"))
                If Not IsDBNull(Row("CLAVE_FINIQUITO")) Then .CLAVE_FINIQUITO = CStr(Row("CLAVE_FINIQUITO"))
                If Not IsDBNull(Row("CLAVE_PUESTO")) Then .CLAVE_PUESTO = CStr(Row("CLAVE_PUESTO"))
                If Not IsDBNull(Row("CLAVE_SUCURSAL")) Then .CLAVE_SUCURSAL = CStr(Row("CLAVE_SUCURSAL"))
                If Not IsDBNull(Row("CLAVE_TRABAJADOR")) Then .CLAVE_TRABAJADOR = CStr(Row("CLAVE_TRABAJADOR"))
                If Not IsDBNull(Row("CONSIDERA_NOMINA")) Then .CONSIDERA_NOMINA = Row("CONSIDERA_NOMINA")
                If Not IsDBNull(Row("FACTOR_INTEGRACION")) Then .FACTOR_INTEGRACION = Row("FACTOR_INTEGRACION")
                If Not IsDBNull(Row("FECHA_APLICACION")) Then .FECHA_APLICACION = Row("FECHA_APLICACION")
                If Not IsDBNull(Row("FECHA_BAJA")) Then .FECHA_BAJA = Row("FECHA_BAJA")
                If Not IsDBNull(Row("FECHA_INGRESO")) Then .FECHA_INGRESO = Row("FECHA_INGRESO")
                If Not IsDBNull(Row("HISTORIAL_VIG")) Then .HISTORIAL_VIG = CStr(Row("HISTORIAL_VIG"))
                ' The row's ID column links the header to its detail records and is read again
                ' below for that lookup.
                If Not IsDBNull(Row("ID")) Then .ID = Row("ID")
                If Not IsDBNull(Row("ISPT_MES")) Then .ISPT_MES = Row("ISPT_MES")
                If Not IsDBNull(Row("LIQUIDA_SALDOS")) Then .LIQUIDA_SALDOS = CStr(Row("LIQUIDA_SALDOS"))
                If Not IsDBNull(Row("MODO")) Then .MODO = CStr(Row("MODO"))
                If Not IsDBNull(Row("NOMBRE")) Then .NOMBRE = CStr(Row("NOMBRE"))
                If Not IsDBNull(Row("OPERACION")) Then .OPERACION = CStr(Row("OPERACION"))
                If Not IsDBNull(Row("PERCEPCION_MES")) Then .PERCEPCION_MES = Row("PERCEPCION_MES")
                If Not IsDBNull(Row("RFC")) Then .RFC = CStr(Row("RFC"))
                If Not IsDBNull(Row("SALARIO_DIARIO")) Then .SALARIO_DIARIO = Row("SALARIO_DIARIO")
                If Not IsDBNull(Row("SALARIO_INTEGRADO")) Then .SALARIO_INTEGRADO = Row("SALARIO_INTEGRADO")
                If Not IsDBNull(Row("SUELDO_VAR")) Then .SUELDO_VAR = Row("SUELDO_VAR")
                If Not IsDBNull(Row("TIPO_FACTOR")) Then .TIPO_FACTOR = CStr(Row("TIPO_FACTOR"))
                Dim oBS As New CLS_RequisicionResFiniquitoDAL
                ' The detail lines are looked up by this row's ID through the detail DAL and
                ' attached to the entity before it is returned.
                .zReqResFiniquito = oBS.GetEntityObjects(Row("ID")) 'PROCEDIMIENTO QUE LLENA EL DETALLE DE LA ENTIDAD
            End With
            ''Regreso el resultado del método
            GetEntityObjects = rReq
        Catch ex As Exception
            ' Wrapping the error in a new Exception keeps only the message: the original exception
            ' type, stack trace and inner exception are not passed on. Every method in this class
            ' follows the same pattern.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the active header with the given ID together with its detail lines. It returns
    ''' Nothing when no active row matches, including when the row exists but activo is false.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Id As Integer) As CLS_RequisicionFiniquitoInfo
        Try
            ''Buscamos la requisición de finiquito que corresponde a la llave enviada
            Dim Tabla As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE ID = '{1}' and activo = '{2}'", BookName, Id, True), ConnectionString)

            ''Si la tabla trajo algún elemento, quiere decir que la requisición existe
            If Not Tabla Is Nothing Then
                ' Only the first row is used, since ID is expected to pick out a single header.
                If Tabla.Rows.Count > 0 Then
                    'Llenamos la entidad de la requisición
                    GetEntityObjects = GetEntityObjects(Tabla.Rows(0))
                Else
                    GetEntityObjects = Nothing
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists the active headers of one company. The key is trimmed and quote-escaped before it goes
    ''' into the WHERE clause, so ' ABC ' matches ABC. When nothing matches, the result is Nothing,
    ''' not an empty list, so callers must test for Nothing before iterating. Passing Nothing as the
    ''' key fails on Trim and comes back as a plain Exception.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Clave_Compania As String) As List(Of CLS_RequisicionFiniquitoInfo)
        Try
            ''Buscamos las requisiciones de finiquito de la compañía enviada
            Dim Tabla As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}' and activo = '{3}' ", BookName, "CLAVE_COMPANIA", SqlTexto(Clave_Compania.Trim), True), ConnectionString)

            ''Si la tabla trajo algún elemento, quiere decir que hay requisiciones
            If Not Tabla Is Nothing Then
                If Tabla.Rows.Count > 0 Then
                    'Llenamos las entidades de las requisiciones
                    Dim Lista As New List(Of CLS_RequisicionFiniquitoInfo)
                    For Each elRow As DataRow In Tabla.Rows
                        Lista.Add(GetEntityObjects(elRow))
                    Next
                    GetEntityObjects = Lista
                Else
                    GetEntityObjects = Nothing
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists all active headers across companies, each with its detail lines, or returns Nothing
    ''' when there are none.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of CLS_RequisicionFiniquitoInfo)
        Try
            ''Buscamos las requisiciones de finiquito activas
            Dim Tabla As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} where activo = '{1}'", BookName, True), ConnectionString)

            ''Si la tabla trajo algún elemento, quiere decir que hay requisiciones
            If Not Tabla Is Nothing Then
                ' The row count is converted to Boolean implicitly: zero is False and any other
                ' count is True, the same test as > 0 in the other overloads.
                If Tabla.Rows.Count Then
                    'Llenamos las entidades de las requisiciones
                    Dim Lista As New List(Of CLS_RequisicionFiniquitoInfo)
                    For Each elRow As DataRow In Tabla.Rows
                        Lista.Add(GetEntityObjects(elRow))
                    Next
                    GetEntityObjects = Lista
                Else
                    GetEntityObjects = Nothing
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the company overload above but selects rows whose activo is false, which are the
    ''' rows SetFiniquitoInactive has switched off.
    ''' </summary>
    Public Function GetEntityObjects_NoActivo(ByVal Clave_Compania As String) As List(Of CLS_RequisicionFiniquitoInfo)
        Try
            ''Buscamos las requisiciones de finiquito inactivas de la compañía enviada
            Dim Tabla As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE {1} = '{2}' and activo = '{3}' ", BookName, "CLAVE_COMPANIA", SqlTexto(Clave_Compania.Trim), False), ConnectionString)

            ''Si la tabla trajo algún elemento, quiere decir que hay requisiciones
            If Not Tabla Is Nothing Then
                If Tabla.Rows.Count > 0 Then
                    'Llenamos las entidades de las requisiciones
                    Dim Lista As New List(Of CLS_RequisicionFiniquitoInfo)
                    For Each elRow As DataRow In Tabla.Rows
                        Lista.Add(GetEntityObjects(elRow))
                    Next
                    GetEntityObjects_NoActivo = Lista
                Else
                    GetEntityObjects_NoActivo = Nothing
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns all inactive headers regardless of company, or Nothing when there are none.
    ''' </summary>
    Public Function GetEntityObjects_NoActivo() As List(Of CLS_RequisicionFiniquitoInfo)
        Try
            ''Buscamos las requisiciones de finiquito inactivas
            Dim Tabla As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} where activo = '{1}'", BookName, False), ConnectionString)

            ''Si la tabla trajo algún elemento, quiere decir que hay requisiciones
            If Not Tabla Is Nothing Then
                If Tabla.Rows.Count Then
                    'Llenamos las entidades de las requisiciones
                    Dim Lista As New List(Of CLS_RequisicionFiniquitoInfo)
                    For Each elRow As DataRow In Tabla.Rows
                        Lista.Add(GetEntityObjects(elRow))
                    Next
                    GetEntityObjects_NoActivo = Lista
                Else
                    GetEntityObjects_NoActivo = Nothing
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
#End Region

#Region "SetFiniquitoInactive()"
    Public Function SetFiniquitoInactive(Id As Integer) As Boolean
        Try
            Dim sql As New StringBuilder
            sql.AppendLine(String.Format("Update {0}", BookName))
            ' String.Format writes False into the text as the word False inside quotes, matching
            ' how True marks active rows in the other statements.
            sql.AppendLine(String.Format("Set {0} = '{1}'", "ACTIVO", False))
            sql.AppendLine(String.Format("Where Id = '{0}'; Select @@RowCount", Id))

            ''Cuando se actualiza debe devolver uno, pues es uno el qeu se debe actualizar.
            If CInt(SqlHelper.ExecuteScalar(sql.ToString, ConnectionString)) > 0 Then
                SetFiniquitoInactive = True
            Else
                SetFiniquitoInactive = False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
#End Region

#Region "Insert()"
    ''' <summary>
    ''' Saves a new header and its detail lines and returns the new header ID. A header is written
    ''' only when the entity is not Nothing and has at least one detail line. Otherwise nothing is
    ''' written and the function returns 0, the default Integer value. It also returns 0 when the
    ''' identity read back is not positive.
    ''' </summary>
    Public Function Insert(ReqFiniquito As CLS_RequisicionFiniquitoInfo) As Integer
        Try
            If Not ReqFiniquito Is Nothing Then
                If Not ReqFiniquito.zReqResFiniquito Is Nothing Then
                    If ReqFiniquito.zReqResFiniquito.Count > 0 Then
                        'Insertamos la cabecera
                        Dim IdCabecera As Integer = CInt(SqlHelper.ExecuteScalar(GetInsertScript(ReqFiniquito), ConnectionString))
                        If IdCabecera > 0 Then
                            Dim oReqResFiniquito As New CLS_RequisicionResFiniquitoDAL
                            For Each rResFiniquito In ReqFiniquito.zReqResFiniquito
                                ' Every detail line is pointed at the new header before saving,
                                ' including lines that already have an ID and go to Update.
                                rResFiniquito.ID_FINIQUITO = IdCabecera
                                ' An ID of 0 marks a line not yet stored, which is inserted; any
                                ' other ID updates the existing detail record.
                                If rResFiniquito.ID = 0 Then
                                    oReqResFiniquito.Insert(rResFiniquito)
                                Else
                                    oReqResFiniquito.Update(rResFiniquito)
                                End If
                            Next
                            Insert = IdCabecera
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the INSERT text for one header. Values are matched to columns by position, so the
    ''' column list and the VALUES lines must stay in the same order. A column added to one list
    ''' needs a value at the same position in the other.
    ''' </summary>
    Private Function GetInsertScript(ByVal ReqFiniquito As CLS_RequisicionFiniquitoInfo) As String
        Dim Sql As New StringBuilder
        ' Dates below 1900-01-01 are replaced by 1900-01-01 and written as 1900/01/01; an unset
        ' Date, which holds year 1, is one such case. The replacement is made on the caller's
        ' entity, so the caller sees the changed dates after Insert returns.
        If ReqFiniquito.FECHA_APLICACION < #1/1/1900# Then ReqFiniquito.FECHA_APLICACION = New Date(1900, 1, 1)
        If ReqFiniquito.FECHA_BAJA < #1/1/1900# Then ReqFiniquito.FECHA_BAJA = New Date(1900, 1, 1)
        If ReqFiniquito.FECHA_INGRESO < #1/1/1900# Then ReqFiniquito.FECHA_INGRESO = New Date(1900, 1, 1)

        Sql.AppendLine("INSERT INTO dbREQFINIQUITOS")
        Sql.AppendLine("([CLAVE_TRABAJADOR],[nombre],[rfc],[CLAVE_COMPANIA],[CLAVE_SUCURSAL],[CLAVE_CENTRO]")
        Sql.AppendLine(",[CLAVE_DEPTO],[CLAVE_PUESTO],[tipo_factor],[factor_integracion],[salario_diario]")
        Sql.AppendLine(",[salario_integrado],[percepcion_mes],[ispt_mes],[fecha_ingreso],[fecha_baja]")
        Sql.AppendLine(",[fecha_aplicacion],[CLAVE_FINIQUITO],[CLAVE_CAUSA],[cheque],[considera_nomina]")
        Sql.AppendLine(",[activo],[LIQUIDA_SALDOS],[CALCULADO],[historial_vig],[operacion],[MODO],[sueldo_var])")
        Sql.AppendLine("VALUES")
        Sql.AppendLine(String.Format("( '{0}'", SqlTexto(ReqFiniquito.CLAVE_TRABAJADOR)))
        Sql.AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.NOMBRE)))
        Sql.AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.RFC)))
        Sql.AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.CLAVE_COMPANIA)))
        Sql.AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.CLAVE_SUCURSAL)))
        Sql.AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.CLAVE_CENTRO)))
        Sql.AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.CLAVE_DEPTO)))
        Sql.AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.CLAVE_PUESTO)))
        Sql.AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.TIPO_FACTOR)))
        ' Numbers are written with String.Format's default formatting under the current culture,
        ' so the decimal separator in the SQL text follows that culture.
        Sql.AppendLine(String.Format(", '{0}'", ReqFiniquito.FACTOR_INTEGRACION))
        Sql.AppendLine(String.Format(", '{0}'", ReqFiniquito.SALARIO_DIARIO))
        Sql.AppendLine(String.Format(", '{0}'", ReqFiniquito.SALARIO_INTEGRADO))
        Sql.AppendLine(String.Format(", '{0}'", ReqFiniquito.PERCEPCION_MES))
        Sql.AppendLine(String.Format(", '{0}'", ReqFiniquito.ISPT_MES))
        With Sql
            ' In the yyyy/MM/dd format the slash is the culture's date separator. Under a culture
            ' that uses slashes, 1900-01-01 comes out as 1900/01/01.
            .AppendLine(String.Format(", '{0}'", ReqFiniquito.FECHA_INGRESO.ToString("yyyy/MM/dd")))
            .AppendLine(String.Format(", '{0}'", ReqFiniquito.FECHA_BAJA.ToString("yyyy/MM/dd")))
            .AppendLine(String.Format(", '{0}'", ReqFiniquito.FECHA_APLICACION.ToString("yyyy/MM/dd")))
            .AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.CLAVE_FINIQUITO)))
            .AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.CLAVE_CAUSA)))
            .AppendLine(String.Format(", '{0}'", ReqFiniquito.CHEQUE))
            .AppendLine(String.Format(", '{0}'", ReqFiniquito.CONSIDERA_NOMINA))
            ' activo is always inserted as True, whatever the entity's ACTIVO value is.
            .AppendLine(String.Format(", '{0}'", True))
            .AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.LIQUIDA_SALDOS)))
            .AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.CALCULADO)))
            .AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.HISTORIAL_VIG)))
            .AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.OPERACION)))
            .AppendLine(String.Format(", '{0}'", SqlTexto(ReqFiniquito.MODO)))
            ' The identity query runs in the same batch as the INSERT, which lets Insert read the
            ' new ID from a single ExecuteScalar call.
            .AppendLine(String.Format(", '{0}'); SELECT @@IDENTITY", ReqFiniquito.SUELDO_VAR))
        End With

        GetInsertScript = Sql.ToString
    End Function
#End Region

#Region "Update()"
    ''' <summary>
    ''' Rewrites an existing header and saves its detail lines, with the same guard as Insert:
    ''' without at least one detail line nothing is written and 0 is returned. The value returned is
    ''' the affected-row count from the update script, normally 1, not the header's ID.
    ''' </summary>
    Public Function Update(ReqFiniquito As CLS_RequisicionFiniquitoInfo) As Integer
        Try
            If Not ReqFiniquito Is Nothing Then
                If Not ReqFiniquito.zReqResFiniquito Is Nothing Then
                    If ReqFiniquito.zReqResFiniquito.Count > 0 Then
                        'Actualizamos la cabecera
                        Dim Id As Integer = CInt(SqlHelper.ExecuteScalar(GetupdateScript(ReqFiniquito), ConnectionString))
                        If Id > 0 Then
                            Dim oReqResFiniquito As New CLS_RequisicionResFiniquitoDAL
                            For Each rResFiniquito In ReqFiniquito.zReqResFiniquito
                                If rResFiniquito.ID = 0 Then
                                    ' New lines are attached to the existing header's ID. Lines
                                    ' that already have an ID keep the ID_FINIQUITO they were
                                    ' loaded with.
                                    rResFiniquito.ID_FINIQUITO = ReqFiniquito.ID
                                    oReqResFiniquito.Insert(rResFiniquito)
                                Else
                                    oReqResFiniquito.Update(rResFiniquito)
                                End If
                            Next
                            Update = Id
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the UPDATE text for the header identified by ReqFiniquito.ID and sets every column.
    ''' Unlike GetInsertScript, it does not move dates up to 1900, so dates are written exactly as
    ''' the entity holds them.
    ''' </summary>
    Private Function GetupdateScript(ByVal ReqFiniquito As CLS_RequisicionFiniquitoInfo) As String
        Try
            Dim Sql As New StringBuilder
            With Sql
                .AppendLine(String.Format("UPDATE dbREQFINIQUITOS"))
                .AppendLine(String.Format("SET [CLAVE_TRABAJADOR] = '{0}' ", SqlTexto(ReqFiniquito.CLAVE_TRABAJADOR)))
                .AppendLine(String.Format(",[nombre] = '{0}'", SqlTexto(ReqFiniquito.NOMBRE)))
                .AppendLine(String.Format(",[rfc] = '{0}'", SqlTexto(ReqFiniquito.RFC)))
                .AppendLine(String.Format(",[CLAVE_COMPANIA] = '{0}'", SqlTexto(ReqFiniquito.CLAVE_COMPANIA)))
                .AppendLine(String.Format(",[CLAVE_SUCURSAL] = '{0}'", SqlTexto(ReqFiniquito.CLAVE_SUCURSAL)))
                .AppendLine(String.Format(",[CLAVE_CENTRO] = '{0}'", SqlTexto(ReqFiniquito.CLAVE_CENTRO)))
                .AppendLine(String.Format(",[CLAVE_DEPTO] = '{0}'", SqlTexto(ReqFiniquito.CLAVE_DEPTO)))
                .AppendLine(String.Format(",[CLAVE_PUESTO] = '{0}'", SqlTexto(ReqFiniquito.CLAVE_PUESTO)))
                .AppendLine(String.Format(",[tipo_factor] = '{0}'", SqlTexto(ReqFiniquito.TIPO_FACTOR)))
                .AppendLine(String.Format(",[factor_integracion] = '{0}'", ReqFiniquito.FACTOR_INTEGRACION))
                .AppendLine(String.Format(",[salario_diario] = '{0}'", ReqFiniquito.SALARIO_DIARIO))
                .AppendLine(String.Format(",[salario_integrado] = '{0}'", ReqFiniquito.SALARIO_INTEGRADO))
                .AppendLine(String.Format(",[percepcion_mes] = '{0}'", ReqFiniquito.PERCEPCION_MES))
                .AppendLine(String.Format(",[ispt_mes] = '{0}'", ReqFiniquito.ISPT_MES))
                .AppendLine(String.Format(",[fecha_ingreso] = '{0}'", ReqFiniquito.FECHA_INGRESO.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[fecha_baja] = '{0}'", ReqFiniquito.FECHA_BAJA.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[fecha_aplicacion] = '{0}'", ReqFiniquito.FECHA_APLICACION.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[CLAVE_FINIQUITO] = '{0}'", SqlTexto(ReqFiniquito.CLAVE_FINIQUITO)))
                .AppendLine(String.Format(",[CLAVE_CAUSA] = '{0}'", SqlTexto(ReqFiniquito.CLAVE_CAUSA)))
                .AppendLine(String.Format(",[cheque] = '{0}'", ReqFiniquito.CHEQUE))
                .AppendLine(String.Format(",[considera_nomina] = '{0}'", ReqFiniquito.CONSIDERA_NOMINA))
                ' Saving a header through Update marks it active again, even if
                ' SetFiniquitoInactive had cleared it.
                .AppendLine(String.Format(",[activo] = '{0}'", True))
                .AppendLine(String.Format(",[LIQUIDA_SALDOS] = '{0}'", SqlTexto(ReqFiniquito.LIQUIDA_SALDOS)))
                .AppendLine(String.Format(",[CALCULADO] = '{0}'", SqlTexto(ReqFiniquito.CALCULADO)))
                .AppendLine(String.Format(",[historial_vig] = '{0}'", SqlTexto(ReqFiniquito.HISTORIAL_VIG)))
                .AppendLine(String.Format(",[operacion] = '{0}'", SqlTexto(ReqFiniquito.OPERACION)))
                .AppendLine(String.Format(",[MODO] = '{0}'", SqlTexto(ReqFiniquito.MODO)))
                .AppendLine(String.Format(",[sueldo_var] = '{0}'", ReqFiniquito.SUELDO_VAR))
                ' The WHERE clause uses the entity's ID, and Update reads the trailing SELECT
                ' @@RowCount as its result.
                .AppendLine(String.Format("WHERE ID = '{0}'; Select @@RowCount", ReqFiniquito.ID))
            End With
            GetupdateScript = Sql.ToString

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
#End Region

#Region "Delete()"
    ''' <summary>
    ''' Removes the header row with the given ID, whether it is active or not, and returns the
    ''' number of rows deleted; the result is 0 when the ID does not exist. This method touches only
    ''' dbREQFINIQUITOS and does not remove detail records.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Try
            Dim Sql As New StringBuilder
            With Sql
                .AppendLine(String.Format("DELETE FROM dbREQFINIQUITOS"))
                .AppendLine(String.Format("WHERE ID = '{0}'; Select @@RowCount", Id))
            End With

            Delete = CInt(SqlHelper.ExecuteScalar(Sql.ToString, ConnectionString))
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
#End Region

End Class
End Namespace
