' Maps rows of the dbREQTRABAJADOR table to CLS_RequisicionTrabajadorInfo objects and back. It
' reads rows as DataTables and turns each DataRow into an entity through the DataRow overload of
' GetEntityObjects. The ID, all-rows, active and inactive queries all reuse that overload. Writes
' go the other way: Insert and Update each build one literal T-SQL script from the entity's
' properties and run it through SqlHelper.ExecuteScalar, and Delete does the same from an ID.
' Every instance first takes its connection string from [GLOBAL].CONFIG.CONN_STRING_SIST and
' checks that the table exists, so no query runs against a missing table.
Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text
Namespace Data
''' <summary>
''' Data access for one table. Each public method opens its own call through SqlHelper with the
''' instance's ConnectionString, so no connection or transaction is shared between calls.
''' </summary>
Public Class CLS_RequisicionTrabajadorDAL
    ''' <summary>
    ''' The table name. It is used by the SELECT queries and by the existence check in the
    ''' constructor, but the INSERT, UPDATE and DELETE scripts spell the name out themselves, so
    ''' renaming the table means changing both places.
    ''' </summary>
    Public Const BookName As String = "dbREQTRABAJADOR"
    Private m_ConnectionString As String
    ''' <summary>
    ''' Set by the constructor from configuration. A caller may assign a different string
    ''' afterwards, and later calls will use it, but the table-existence check has already run
    ''' against the configured one.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal value As String)
            m_ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' Construction fails with an exception instead of giving back an unusable object. That happens
    ''' when no connection string is configured, or when the table is not found with that string.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrEmpty([GLOBAL].CONFIG.CONN_STRING_SIST) Then
            ' In a new instance the backing field is still Nothing at this point, so the
            ' configured string is always copied in here.
            If String.IsNullOrEmpty(m_ConnectionString) Then
                m_ConnectionString = [GLOBAL].CONFIG.CONN_STRING_SIST
            End If
        Else
            Throw New Exception("No recibí la información relacionada con la base de datos")
        End If

        ' The check runs once per instance. Because every method builds a new DAL, each creation
        ' costs one extra round trip to the database.
        If Not SqlHelper.TableExists(BookName, ConnectionString) Then
            Throw New Exception("No existe la tabla dbREQTRABAJADOR, favor de contactar a su proveedor.")
        End If
    End Sub

    ''' <summary>
    ''' Escapes text for a single-quoted SQL literal by doubling each apostrophe. For example,
    ''' O'Brien becomes O''Brien, so the quote does not end the literal early. Nothing passes
    ''' through unchanged, and String.Format then renders it as an empty string, so a Nothing
    ''' property is written as ''.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Builds an entity from one row. The row must contain every column named below, or Row(...)
    ''' throws. A column holding DBNull is skipped, so that property keeps its type default: Nothing
    ''' for strings, 0 for numbers, False for Boolean, and Date's minimum value for dates. CType
    ''' throws if a stored value cannot convert to the property's type. Every exception is re-thrown
    ''' as a plain Exception carrying only the message.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_RequisicionTrabajadorInfo
        Try

            Dim CLS_RequisicionTrabajadorInfo As New CLS_RequisicionTrabajadorInfo
            With CLS_RequisicionTrabajadorInfo
                If Not IsDBNull(Row("activo")) Then .activo = CType(Row("activo"), Boolean)
                If Not IsDBNull(Row("año_Emisión")) Then .año_Emisión = CType(Row("año_Emisión"), Integer)
                If Not IsDBNull(Row("apellido_Materno")) Then .apellido_Materno = CType(Row("apellido_Materno"), String)
                If Not IsDBNull(Row("apellido_Paterno")) Then .apellido_Paterno = CType(Row("apellido_Paterno"), String)
                If Not IsDBNull(Row("avisar_A")) Then .avisar_A = CType(Row("avisar_A"), String)
                If Not IsDBNull(Row("calle")) Then .calle = CType(Row("calle"), String)
                If Not IsDBNull(Row("codigo_Postal")) Then .codigo_Postal = CType(Row("codigo_Postal"), String)
                If Not IsDBNull(Row("colonia")) Then .colonia = CType(Row("colonia"), String)
                If Not IsDBNull(Row("contrato_Por")) Then .contrato_Por = CType(Row("contrato_Por"), String)
                ' The column credito_FONACOT feeds the property spelled Credito_FONACOT. Names
                ' differ in case between column and property in several places, so match each pair
                ' by the line, not by the name.
                If Not IsDBNull(Row("credito_FONACOT")) Then .Credito_FONACOT = CType(Row("credito_FONACOT"), Boolean)
                If Not IsDBNull(Row("credito_Infonavit")) Then .credito_Infonavit = CType(Row("credito_Infonavit"), Boolean)
                If Not IsDBNull(Row("cuenta_Banco")) Then .cuenta_Banco = CType(Row("cuenta_Banco"), String)
                If Not IsDBNull(Row("CURP")) Then .CURP = CType(Row("CURP"), String)
                If Not IsDBNull(Row("cve_Departamento")) Then .cve_Departamento = CType(Row("cve_Departamento"), String)
                If Not IsDBNull(Row("cve_Puesto")) Then .cve_Puesto = CType(Row("cve_Puesto"), String)
                If Not IsDBNull(Row("documento_Probatorio")) Then .documento_Probatorio = CType(Row("documento_Probatorio"), String)
                If Not IsDBNull(Row("edad")) Then .edad = CType(Row("edad"), Integer)
                If Not IsDBNull(Row("eMail")) Then .eMail = CType(Row("eMail"), String)
                If Not IsDBNull(Row("estado")) Then .estado = CType(Row("estado"), String)
                If Not IsDBNull(Row("estado_Civil")) Then .estado_Civil = CType(Row("estado_Civil"), String)
                ' All six date columns go to Date properties. A NULL date therefore becomes Date's
                ' minimum value, and the insert and update scripts write that back as 0001/01/01.
                If Not IsDBNull(Row("fecha_Ingerso")) Then .fecha_Ingerso = CType(Row("fecha_Ingerso"), Date)
                If Not IsDBNull(Row("Fecha_Nacimiento")) Then .Fecha_Nacimiento = CType(Row("Fecha_Nacimiento"), Date)
                If Not IsDBNull(Row("fecha_Nacimiento_1")) Then .fecha_Nacimiento_1 = CType(Row("fecha_Nacimiento_1"), Date)
                If Not IsDBNull(Row("fecha_Nacimiento_2")) Then .fecha_Nacimiento_2 = CType(Row("fecha_Nacimiento_2"), Date)
                If Not IsDBNull(Row("fecha_Nacimiento_3")) Then .fecha_Nacimiento_3 = CType(Row("fecha_Nacimiento_3"), Date)
                If Not IsDBNull(Row("fecha_Nacimiento_4")) Then .fecha_Nacimiento_4 = CType(Row("fecha_Nacimiento_4"), Date)
                If Not IsDBNull(Row("fecha_Vencimiento")) Then .fecha_Vencimiento = CType(Row("fecha_Vencimiento"), Date)
                If Not IsDBNull(Row("ID")) Then .ID = CType(Row("ID"), Integer)
                If Not IsDBNull(Row("IMSS")) Then .IMSS = CType(Row("IMSS"), String)
                If Not IsDBNull(Row("institución_Educativa")) Then .institución_Educativa = CType(Row("institución_Educativa"), String)
                If Not IsDBNull(Row("lugar_Nacimiento")) Then .lugar_Nacimiento = CType(Row("lugar_Nacimiento"), String)
                If Not IsDBNull(Row("municipio")) Then .municipio = CType(Row("municipio"), String)
                If Not IsDBNull(Row("nivel_Maximo_Estudios")) Then .nivel_Maximo_Estudios = CType(Row("nivel_Maximo_Estudios"), String)
                If Not IsDBNull(Row("nombre_Carrera")) Then .nombre_Carrera = CType(Row("nombre_Carrera"), String)
                If Not IsDBNull(Row("nombre_Conyugue")) Then .nombre_Conyugue = CType(Row("nombre_Conyugue"), String)
                ' The column nombre_Hijos_1 maps to the property nombre_Hijos1, without the second
                ' underscore. The insert and update scripts use the same pair.
                If Not IsDBNull(Row("nombre_Hijos_1")) Then .nombre_Hijos1 = CType(Row("nombre_Hijos_1"), String)
                If Not IsDBNull(Row("nombre_Hijos_2")) Then .nombre_Hijos_2 = CType(Row("nombre_Hijos_2"), String)
                If Not IsDBNull(Row("nombre_Hijos_3")) Then .nombre_Hijos_3 = CType(Row("nombre_Hijos_3"), String)
                If Not IsDBNull(Row("nombre_Hijos_4")) Then .nombre_Hijos_4 = CType(Row("nombre_Hijos_4"), String)
                If Not IsDBNull(Row("nombre_Madre")) Then .nombre_Madre = CType(Row("nombre_Madre"), String)
                If Not IsDBNull(Row("nombre_Padre")) Then .nombre_Padre = CType(Row("nombre_Padre"), String)
                If Not IsDBNull(Row("Nombres")) Then .Nombres = CType(Row("Nombres"), String)
                ' Both credit numbers are read as Long, so the stored value must fit a 64-bit
                ' integer for the conversion to succeed.
                If Not IsDBNull(Row("numero_Credito_FONACOT")) Then .numero_Credito_FONACOT = CType(Row("numero_Credito_FONACOT"), Long)
                If Not IsDBNull(Row("numero_Credito_Infonavit")) Then .numero_Credito_Infonavit = CType(Row("numero_Credito_Infonavit"), Long)
                If Not IsDBNull(Row("numero_Exterior")) Then .numero_Exterior = CType(Row("numero_Exterior"), String)
                If Not IsDBNull(Row("numero_interior")) Then .numero_interior = CType(Row("numero_interior"), String)
                If Not IsDBNull(Row("RFC_y_Homoclave")) Then .RFC_y_Homoclave = CType(Row("RFC_y_Homoclave"), String)
                ' The salary columns convert to Double. They are written back as quoted text in
                ' the current culture's number format.
                If Not IsDBNull(Row("salario_Diario")) Then .salario_Diario = CType(Row("salario_Diario"), Double)
                If Not IsDBNull(Row("salario_Diario_Integrado")) Then .salario_Diario_Integrado = CType(Row("salario_Diario_Integrado"), Double)
                If Not IsDBNull(Row("cve_Sucursal")) Then .cve_Sucursal = CType(Row("cve_Sucursal"), String)
                If Not IsDBNull(Row("sexo")) Then .sexo = CType(Row("sexo"), String)
                If Not IsDBNull(Row("sueldo_Mensual")) Then .sueldo_Mensual = CType(Row("sueldo_Mensual"), Double)
                If Not IsDBNull(Row("sustituye_A")) Then .sustituye_A = CType(Row("sustituye_A"), String)
                If Not IsDBNull(Row("telefono")) Then .telefono = CType(Row("telefono"), String)
                If Not IsDBNull(Row("tipo_Empleado")) Then .tipo_Empleado = CType(Row("tipo_Empleado"), String)
                ' The column is UMFF, but the property is UMF. The insert and update scripts keep
                ' this same pairing.
                If Not IsDBNull(Row("UMFF")) Then .UMF = CType(Row("UMFF"), String)
                If Not IsDBNull(Row("cve_Empresa")) Then .cve_Empresa = CType(Row("cve_Empresa"), String)
                If Not IsDBNull(Row("cve_Trabajador")) Then .cve_Trabajador = CType(Row("cve_Trabajador"), String)
                If Not IsDBNull(Row("tipo_Contrato")) Then .tipo_Contrato = CType(Row("tipo_Contrato"), String)
            End With
            Return CLS_RequisicionTrabajadorInfo
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first row whose ID matches, or Nothing when the table has no such row. Id is an
    ''' Integer, so it is placed in the SQL unquoted as a plain number.
    ''' </summary>
    Public Function GetEntityObjects(ByVal Id As Integer) As CLS_RequisicionTrabajadorInfo
        Try
            Dim sql As New StringBuilder
            sql.AppendLine(String.Format("SELECT * FROM {0} WHERE ID = {1}", BookName, Id))
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(sql.ToString, Me.ConnectionString)
            ' The table is checked for Nothing as well as for zero rows before indexing Rows(0),
            ' so the code falls through to return Nothing instead of throwing.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Return GetEntityObjects(dt.Rows(0))
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns every row of the table in the order the database returns them, since the query has
    ''' no ORDER BY. An empty table gives an empty list, not Nothing.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of CLS_RequisicionTrabajadorInfo)
        Try
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}", BookName), Me.ConnectionString)
            Dim lstCLS_RequisicionTrabajadorInfo As New List(Of CLS_RequisicionTrabajadorInfo)
            ' Each row goes through the same DataRow mapper, so the null and conversion rules
            ' above apply to every item.
            For Each dr As DataRow In dt.Rows
                lstCLS_RequisicionTrabajadorInfo.Add(Me.GetEntityObjects(dr))
            Next
            Return lstCLS_RequisicionTrabajadorInfo
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record and returns the new row's identity value, which the script selects after
    ''' the INSERT. The Object from ExecuteScalar is converted to Integer on return. The entity's ID
    ''' property is not written, so the database assigns the key.
    ''' </summary>
    Public Function Insert(ByVal RequisicionTrabajadorInfo As CLS_RequisicionTrabajadorInfo) As Integer
        Try
            ' A Nothing entity is rejected here, before GetInsertScript would dereference it.
            If RequisicionTrabajadorInfo Is Nothing Then Throw New Exception("no recibí el objeto RequisicionTrabajadorInfo")
            Return SqlHelper.ExecuteScalar(Me.GetInsertScript(RequisicionTrabajadorInfo), Me.ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the INSERT script. The column list and the VALUES list are positional, so the nth
    ''' value must belong to the nth column. Adding, removing or reordering a column means editing
    ''' both lists in the same order, or values will land in the wrong columns.
    ''' </summary>
    Private Function GetInsertScript(ByVal RequisicionTrabajadorInfo As CLS_RequisicionTrabajadorInfo) As String
        Try
            Dim Sql As New StringBuilder
            With Sql
                .AppendLine("INSERT INTO dbREQTRABAJADOR")
                ' There are 58 columns here, and each has exactly one value line below. ID is left
                ' out because the database generates it.
                .AppendLine("([cve_Departamento],[cve_Puesto],[fecha_Ingerso],[tipo_Empleado]")
                .AppendLine(",[contrato_Por],[fecha_Vencimiento],[sustituye_A],[apellido_Paterno],[apellido_Materno]")
                .AppendLine(",[Nombres],[Fecha_Nacimiento],[lugar_Nacimiento],[edad],[estado_Civil],[sexo]")
                .AppendLine(",[nivel_Maximo_Estudios],[documento_Probatorio],[año_Emisión],[institución_Educativa]")
                .AppendLine(",[nombre_Carrera],[IMSS],[UMFF],[RFC_y_Homoclave],[credito_Infonavit],[numero_Credito_Infonavit]")
                .AppendLine(",[credito_FONACOT],[numero_Credito_FONACOT],[calle],[numero_Exterior],[numero_interior]")
                .AppendLine(",[colonia],[municipio],[estado],[codigo_Postal],[telefono],[cuenta_Banco],[eMail]")
                .AppendLine(",[CURP],[nombre_Madre],[nombre_Padre],[avisar_A],[nombre_Conyugue],[nombre_Hijos_1]")
                .AppendLine(",[nombre_Hijos_2],[nombre_Hijos_3],[nombre_Hijos_4],[fecha_Nacimiento_1],[fecha_Nacimiento_2]")
                .AppendLine(",[fecha_Nacimiento_3],[fecha_Nacimiento_4],[sueldo_Mensual],[salario_Diario],[salario_Diario_Integrado],[activo],[cve_Empresa],[cve_Sucursal],[cve_Trabajador],[tipo_Contrato] )")
                .AppendLine("VALUES")
                ' Every value, of whatever type, is wrapped in single quotes, so the database
                ' converts the text to each column's type. Text values go through SqlText first so
                ' an embedded apostrophe stays inside the literal.
                .AppendLine(String.Format("('{0}'", SqlText(RequisicionTrabajadorInfo.cve_Departamento)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.cve_Puesto)))
                ' In a custom format string the '/' is the current culture's date separator. So 5
                ' March 2024 gives '2024/03/05' where that separator is '/', and an unset Date
                ' gives '0001/01/01'.
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Ingerso.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.tipo_Empleado)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.contrato_Por)))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Vencimiento.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.sustituye_A)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.apellido_Paterno)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.apellido_Materno)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.Nombres)))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.Fecha_Nacimiento.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.lugar_Nacimiento)))
                ' Integers, Longs and Doubles are formatted by String.Format with the current
                ' culture. For example, an age of 0 is sent as '0', and a Double uses that
                ' culture's decimal separator.
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.edad))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.estado_Civil)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.sexo)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.nivel_Maximo_Estudios)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.documento_Probatorio)))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.año_Emisión))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.institución_Educativa)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Carrera)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.IMSS)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.UMF)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.RFC_y_Homoclave)))
                ' A Boolean formats as True or False, so this sends the text 'True' or 'False' for
                ' the column to convert.
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.credito_Infonavit))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.numero_Credito_Infonavit))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.Credito_FONACOT))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.numero_Credito_FONACOT))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.calle)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.numero_Exterior)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.numero_interior)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.colonia)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.municipio)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.estado)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.codigo_Postal)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.telefono)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.cuenta_Banco)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.eMail)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.CURP)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Madre)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Padre)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.avisar_A)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Conyugue)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Hijos1)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Hijos_2)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Hijos_3)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Hijos_4)))
                ' The four child birth dates are always sent, even when the matching child-name
                ' fields are empty. An unset date goes in as 0001/01/01.
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_1.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_2.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_3.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_4.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.sueldo_Mensual))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.salario_Diario))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.salario_Diario_Integrado))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.activo))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.cve_Empresa)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.cve_Sucursal)))
                .AppendLine(String.Format(",'{0}'", SqlText(RequisicionTrabajadorInfo.cve_Trabajador)))
                ' The last value closes the VALUES list. The same batch then selects @@Identity,
                ' which is the value ExecuteScalar hands back to Insert as the new ID.
                .AppendLine(String.Format(",'{0}'); Select @@Identity", SqlText(RequisicionTrabajadorInfo.tipo_Contrato)))
            End With
            Return Sql.ToString
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites every column of the row whose ID equals the entity's ID. It returns the affected
    ''' row count from the script: 1 when the row exists and 0 when no row has that ID. Properties
    ''' the caller never set are written as their defaults, so the entity should come from
    ''' GetEntityObjects(Id) before it is changed and passed here.
    ''' </summary>
    Public Function Update(ByVal RequisicionTrabajadorInfo As CLS_RequisicionTrabajadorInfo) As Integer
        Try
            ' The Nothing check comes before GetUpdateString, which reads the entity's properties.
            If RequisicionTrabajadorInfo Is Nothing Then Throw New Exception("no recibí el objeto RequisicionTrabajadorInfo")
            Return SqlHelper.ExecuteScalar(GetUpdateString(RequisicionTrabajadorInfo), Me.ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the UPDATE script. Each SET line names its own column, so the order of these lines
    ''' does not matter. The value formats match GetInsertScript: quoted text, escaped strings,
    ''' dates as yyyy/MM/dd, and Booleans as True or False.
    ''' </summary>
    Private Function GetUpdateString(ByVal RequisicionTrabajadorInfo As CLS_RequisicionTrabajadorInfo) As String
        Try
            Dim Sql As New StringBuilder
            With Sql
                .AppendLine(String.Format("UPDATE dbREQTRABAJADOR"))
                .AppendLine(String.Format("SET [cve_Departamento] = '{0}'", SqlText(RequisicionTrabajadorInfo.cve_Departamento)))
                .AppendLine(String.Format(",[cve_Puesto] = '{0}'", SqlText(RequisicionTrabajadorInfo.cve_Puesto)))
                .AppendLine(String.Format(",[fecha_Ingerso] = '{0}'", RequisicionTrabajadorInfo.fecha_Ingerso.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[tipo_Empleado] = '{0}'", SqlText(RequisicionTrabajadorInfo.tipo_Empleado)))
                .AppendLine(String.Format(",[contrato_Por] = '{0}'", SqlText(RequisicionTrabajadorInfo.contrato_Por)))
                .AppendLine(String.Format(",[fecha_Vencimiento] = '{0}'", RequisicionTrabajadorInfo.fecha_Vencimiento.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[sustituye_A] = '{0}'", SqlText(RequisicionTrabajadorInfo.sustituye_A)))
                .AppendLine(String.Format(",[apellido_Paterno] = '{0}'", SqlText(RequisicionTrabajadorInfo.apellido_Paterno)))
                .AppendLine(String.Format(",[apellido_Materno] = '{0}'", SqlText(RequisicionTrabajadorInfo.apellido_Materno)))
                .AppendLine(String.Format(",[Nombres] = '{0}'", SqlText(RequisicionTrabajadorInfo.Nombres)))
                .AppendLine(String.Format(",[Fecha_Nacimiento] = '{0}'", RequisicionTrabajadorInfo.Fecha_Nacimiento.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[lugar_Nacimiento] = '{0}'", SqlText(RequisicionTrabajadorInfo.lugar_Nacimiento)))
                .AppendLine(String.Format(",[edad] = '{0}'", RequisicionTrabajadorInfo.edad))
                .AppendLine(String.Format(",[estado_Civil] = '{0}'", SqlText(RequisicionTrabajadorInfo.estado_Civil)))
                .AppendLine(String.Format(",[sexo] = '{0}'", SqlText(RequisicionTrabajadorInfo.sexo)))
                .AppendLine(String.Format(",[nivel_Maximo_Estudios] = '{0}'", SqlText(RequisicionTrabajadorInfo.nivel_Maximo_Estudios)))
                .AppendLine(String.Format(",[documento_Probatorio] = '{0}'", SqlText(RequisicionTrabajadorInfo.documento_Probatorio)))
                .AppendLine(String.Format(",[año_Emisión] = '{0}'", RequisicionTrabajadorInfo.año_Emisión))
                .AppendLine(String.Format(",[institución_Educativa] = '{0}'", SqlText(RequisicionTrabajadorInfo.institución_Educativa)))
                .AppendLine(String.Format(",[nombre_Carrera] = '{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Carrera)))
                .AppendLine(String.Format(",[IMSS] = '{0}'", SqlText(RequisicionTrabajadorInfo.IMSS)))
                ' As in the insert, the UMFF column takes its value from the UMF property.
                .AppendLine(String.Format(",[UMFF] = '{0}'", SqlText(RequisicionTrabajadorInfo.UMF)))
                .AppendLine(String.Format(",[RFC_y_Homoclave] = '{0}'", SqlText(RequisicionTrabajadorInfo.RFC_y_Homoclave)))
                .AppendLine(String.Format(",[credito_Infonavit] = '{0}'", RequisicionTrabajadorInfo.credito_Infonavit))
                .AppendLine(String.Format(",[numero_Credito_Infonavit] = '{0}'", RequisicionTrabajadorInfo.numero_Credito_Infonavit))
                .AppendLine(String.Format(",[credito_FONACOT] = '{0}'", RequisicionTrabajadorInfo.Credito_FONACOT))
                .AppendLine(String.Format(",[numero_Credito_FONACOT] = '{0}'", RequisicionTrabajadorInfo.numero_Credito_FONACOT))
                .AppendLine(String.Format(",[calle] = '{0}'", SqlText(RequisicionTrabajadorInfo.calle)))
                .AppendLine(String.Format(",[numero_Exterior] = '{0}'", SqlText(RequisicionTrabajadorInfo.numero_Exterior)))
                .AppendLine(String.Format(",[numero_interior] = '{0}'", SqlText(RequisicionTrabajadorInfo.numero_interior)))
                .AppendLine(String.Format(",[colonia] = '{0}'", SqlText(RequisicionTrabajadorInfo.colonia)))
                .AppendLine(String.Format(",[municipio] = '{0}'", SqlText(RequisicionTrabajadorInfo.municipio)))
                .AppendLine(String.Format(",[estado] = '{0}'", SqlText(RequisicionTrabajadorInfo.estado)))
                .AppendLine(String.Format(",[codigo_Postal] = '{0}'", SqlText(RequisicionTrabajadorInfo.codigo_Postal)))
                .AppendLine(String.Format(",[telefono] = '{0}'", SqlText(RequisicionTrabajadorInfo.telefono)))
                .AppendLine(String.Format(",[cuenta_Banco] = '{0}'", SqlText(RequisicionTrabajadorInfo.cuenta_Banco)))
                .AppendLine(String.Format(",[eMail] = '{0}'", SqlText(RequisicionTrabajadorInfo.eMail)))
                .AppendLine(String.Format(",[CURP] = '{0}'", SqlText(RequisicionTrabajadorInfo.CURP)))
                .AppendLine(String.Format(",[nombre_Madre] = '{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Madre)))
                .AppendLine(String.Format(",[nombre_Padre] = '{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Padre)))
                .AppendLine(String.Format(",[avisar_A] = '{0}'", SqlText(RequisicionTrabajadorInfo.avisar_A)))
                .AppendLine(String.Format(",[nombre_Conyugue] = '{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Conyugue)))
                .AppendLine(String.Format(",[nombre_Hijos_1] = '{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Hijos1)))
                .AppendLine(String.Format(",[nombre_Hijos_2] = '{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Hijos_2)))
                .AppendLine(String.Format(",[nombre_Hijos_3] = '{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Hijos_3)))
                .AppendLine(String.Format(",[nombre_Hijos_4] = '{0}'", SqlText(RequisicionTrabajadorInfo.nombre_Hijos_4)))
                .AppendLine(String.Format(",[fecha_Nacimiento_1] = '{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_1.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[fecha_Nacimiento_2] = '{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_2.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[fecha_Nacimiento_3] = '{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_3.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[fecha_Nacimiento_4] = '{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_4.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[sueldo_Mensual] = '{0}'", RequisicionTrabajadorInfo.sueldo_Mensual))
                .AppendLine(String.Format(",[salario_Diario] = '{0}'", RequisicionTrabajadorInfo.salario_Diario))
                ' Here activo is set before salario_Diario_Integrado, unlike the insert list. That
                ' is harmless because SET assignments are named, not positional.
                .AppendLine(String.Format(",[activo] = '{0}'", RequisicionTrabajadorInfo.activo))
                .AppendLine(String.Format(",[salario_Diario_Integrado] = '{0}'", RequisicionTrabajadorInfo.salario_Diario_Integrado))
                .AppendLine(String.Format(",[cve_Empresa] = '{0}'", SqlText(RequisicionTrabajadorInfo.cve_Empresa)))
                .AppendLine(String.Format(",[cve_Sucursal] = '{0}'", SqlText(RequisicionTrabajadorInfo.cve_Sucursal)))
                .AppendLine(String.Format(",[cve_Trabajador] = '{0}'", SqlText(RequisicionTrabajadorInfo.cve_Trabajador)))
                .AppendLine(String.Format(",[tipo_Contrato] = '{0}'", SqlText(RequisicionTrabajadorInfo.tipo_Contrato)))
                ' The key is the only condition, so at most the one row with this ID changes. The
                ' integer is quoted, and the database converts it back to a number for the
                ' comparison.
                .AppendLine(String.Format("WHERE ID = '{0}';", RequisicionTrabajadorInfo.ID))
                ' Reading @@RowCount right after the UPDATE gives the number of rows that
                ' statement changed. That number is the scalar Update returns.
                .AppendLine(String.Format("SELECT @@RowCount"))
            End With
            Return Sql.ToString
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row with this ID and returns how many rows were removed: 1 when it existed and 0
    ''' otherwise. Deleting the same ID twice returns 0 the second time.
    ''' </summary>
    Public Function Delete(ByVal Id As Integer) As Integer
        Try
            Dim Sql As New StringBuilder
            With Sql
                .AppendLine(String.Format("DELETE FROM dbREQTRABAJADOR"))
                ' The DELETE and the row-count SELECT run in one batch. This way @@RowCount still
                ' refers to the DELETE when it is read.
                .AppendLine(String.Format("WHERE ID = '{0}'; Select @@RowCount", Id))
            End With
            Return SqlHelper.ExecuteScalar(Sql.ToString, Me.ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns only rows whose activo column equals 1. It maps each one the same way
    ''' GetEntityObjects does.
    ''' </summary>
    Public Function GetActiveEntityObject() As List(Of CLS_RequisicionTrabajadorInfo)
        Try
            ' A row whose activo is NULL matches neither this query nor the inactive one. Such a
            ' row shows up only in the unfiltered GetEntityObjects list.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where [activo] = 1 ", BookName), Me.ConnectionString)
            Dim lstCLS_RequisicionTrabajadorInfo As New List(Of CLS_RequisicionTrabajadorInfo)
            For Each dr As DataRow In dt.Rows
                lstCLS_RequisicionTrabajadorInfo.Add(Me.GetEntityObjects(dr))
            Next
            Return lstCLS_RequisicionTrabajadorInfo
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns only rows whose activo column equals 0. Together with the active list, this covers
    ''' every row that has a non-NULL activo.
    ''' </summary>
    Public Function GetInActiveEntityObject() As List(Of CLS_RequisicionTrabajadorInfo)
        Try
            ' This is the same query shape as the active list with the opposite flag. Changing the
            ' filter in one method likely needs the matching change in the other.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where [activo] = 0 ", BookName), Me.ConnectionString)
            Dim lstCLS_RequisicionTrabajadorInfo As New List(Of CLS_RequisicionTrabajadorInfo)
            For Each dr As DataRow In dt.Rows
                lstCLS_RequisicionTrabajadorInfo.Add(Me.GetEntityObjects(dr))
            Next
            Return lstCLS_RequisicionTrabajadorInfo
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
End Namespace
