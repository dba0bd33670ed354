' Holds one worker's absence or incapacity record in memory and moves such records to and from the
' database through stored procedures. Callers fill the properties, then call InsertIncapacidad to
' store the record or DeleteIncapacidad to remove it by Id and company key. The shared lookups
' return DataTables by absence type and date, by worker, or by worker and company, and
' GetIncapacidadesByID fetches rows for an id passed as its argument. Each method opens its own
' connection from gCONFIG.CONN_STRING_SIST, runs one procedure and closes it in Finally, so no
' connection is shared between calls.
Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Public Class CLS_AUSENTISMO
    ''' <summary>
    ''' Record key; only DeleteIncapacidad sends it, and it stays 0 until a caller sets Id.
    ''' </summary>
    Private _ID As Integer
    Private _CLAVE_TRABAJADOR As String = ""
    ''' <summary>
    ''' Both dates default to the moment the object is built, so a record whose dates are never set
    ''' starts and ends at the same instant.
    ''' </summary>
    Private _fecha_inicio As DateTime = Date.Now
    Private _fecha_fin As DateTime = Date.Now
    Private _duracion As Integer = 0
    Private _tipo_ausentismo As String = ""
    ''' <summary>
    ''' These five text fields start as Nothing here and are set to empty strings by the
    ''' constructor.
    ''' </summary>
    Private _nota As String
    Private _ramaImss As String
    Private _riesgo As String
    Private _secuela As String
    Private _clasificacion As String = ""
    ''' <summary>
    ''' _CLAVE_EMPRESA, _anticipadas and _periodo stay Nothing unless a caller sets them, and
    ''' InsertIncapacidad calls Trim on all three, so they must be set before it runs;
    ''' DeleteIncapacidad needs ClaveEmpresa set in the same way.
    ''' </summary>
    Private _CLAVE_EMPRESA As String
    Private _folio_incapacidad As String
    Private _anticipadas As String
    Private _periodo As String
    Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property
    Property Periodo() As String
        Get
            Return _periodo
        End Get
        Set(ByVal Value As String)
            _periodo = Value
        End Set
    End Property

    Property Anticipadas() As String
        Get
            Return _anticipadas
        End Get
        Set(ByVal Value As String)
            _anticipadas = Value
        End Set
    End Property

    Property ClaveEmpresa() As String
        Get
            Return _CLAVE_EMPRESA
        End Get
        Set(ByVal Value As String)
            _CLAVE_EMPRESA = Value
        End Set
    End Property
    Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property
    Property FechaInicial() As DateTime
        Get
            Return _fecha_inicio
        End Get
        Set(ByVal Value As DateTime)
            _fecha_inicio = Value
        End Set
    End Property
    Property FechaFinal() As DateTime
        Get
            Return _fecha_fin
        End Get
        Set(ByVal Value As DateTime)
            _fecha_fin = Value
        End Set
    End Property
    Property Duracion() As Integer
        Get
            Return _duracion
        End Get
        Set(ByVal Value As Integer)
            _duracion = Value
        End Set
    End Property
    Property TipoAusentismo() As String
        Get
            Return _tipo_ausentismo
        End Get
        Set(ByVal Value As String)
            _tipo_ausentismo = Value
        End Set
    End Property
    Property Nota() As String
        Get
            Return _nota
        End Get
        Set(ByVal Value As String)
            _nota = Value
        End Set
    End Property
    Property FolioIncapacidad() As String
        Get
            Return _folio_incapacidad
        End Get
        Set(ByVal Value As String)
            _folio_incapacidad = Value
        End Set
    End Property
    Property RamaImss() As String
        Get
            Return _ramaImss
        End Get
        Set(ByVal Value As String)
            _ramaImss = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed as Object so callers can pass values that are not strings; the setter converts with
    ''' CStr, so 3 is stored as "3", and the getter returns that stored string.
    ''' </summary>
    Property RiesgoTrabajo() As Object
        Get
            Return _riesgo
        End Get
        Set(ByVal Value As Object)
            _riesgo = CStr(Value)
        End Set
    End Property
    Property Secuela() As String
        Get
            Return _secuela
        End Get
        Set(ByVal Value As String)
            _secuela = Value
        End Set
    End Property
    Property Clasificacion() As String
        Get
            Return _clasificacion
        End Get
        Set(ByVal Value As String)
            _clasificacion = Value
        End Set
    End Property
    ''' <summary>
    ''' Gives the note, folio and the three IMSS-related keys empty-string values, so the insert
    ''' sends them as text even when a caller never touches them.
    ''' </summary>
    Sub New()
        _nota = ""
        _folio_incapacidad = ""
        _ramaImss = ""
        _riesgo = ""
        _secuela = ""
    End Sub
    ''' <summary>
    ''' Sends every property except Id to the insert procedure; the caller must fill the record
    ''' first, because nothing here validates dates, duration or keys.
    ''' </summary>
    Sub InsertIncapacidad()
        Dim dbConn As SqlConnection
        Dim cmdComm As SqlCommand
        Try
            dbConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dbConn.Open()
            cmdComm = New SqlCommand
            cmdComm.Connection = dbConn
            ' CommandTimeout is counted in seconds, and every method in this class uses this same
            ' value.
            cmdComm.CommandTimeout = 30000
            cmdComm.CommandType = CommandType.StoredProcedure
            cmdComm.CommandText = "sp_CAP_AddIncapacidad_"
            cmdComm.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cmdComm.Parameters.Add("@fecha_i", _fecha_inicio)
            cmdComm.Parameters.Add("@fecha_f", _fecha_fin)
            cmdComm.Parameters.Add("@duracion", _duracion)
            cmdComm.Parameters.Add("@tipo", _tipo_ausentismo)
            ' Classification is sent upper-cased, so "temporal" goes as "TEMPORAL"; the "" default
            ' on the field keeps ToUpper from running on Nothing.
            cmdComm.Parameters.Add("@clasificacion", _clasificacion.ToUpper())
            cmdComm.Parameters.Add("@nota", _nota)
            cmdComm.Parameters.Add("@folio", _folio_incapacidad)
            ' In VB a string compared with = Nothing is true for both Nothing and "", so each of
            ' these three keys is sent as "" in either case and unchanged otherwise; IIf evaluates
            ' both branches, which costs nothing here because both are plain values.
            cmdComm.Parameters.Add("@CLAVE_RAMA", IIf(_ramaImss = Nothing, "", _ramaImss))
            cmdComm.Parameters.Add("@CLAVE_RIESGO", IIf(_riesgo = Nothing, "", _riesgo))
            cmdComm.Parameters.Add("@CLAVE_SECUELA", IIf(_secuela = Nothing, "", _secuela))
            ' The three trimmed keys lose surrounding spaces, so " 01 " is sent as "01".
            cmdComm.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_EMPRESA.Trim())
            cmdComm.Parameters.Add("@ANTICIPADAS", _anticipadas.Trim())
            cmdComm.Parameters.Add("@PERIODO", _periodo.Trim())
            cmdComm.ExecuteNonQuery()
        Catch ex As Exception
            ' Failures are shown in a message box and then rethrown, so the caller can tell
            ' whether the insert ran.
            MessageBox.Show("CLS_AUSENTISMO.InsertIncapacidad : " & ex.Message)
            Throw
        Finally
            ' The null-conditional calls matter because a failure in Open leaves cmdComm
            ' unassigned; closing before disposing returns the connection whether or not the
            ' command ran.
            dbConn?.Close()
            cmdComm?.Dispose()
            dbConn?.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Only Id and ClaveEmpresa are sent, so a caller can delete with an otherwise empty instance
    ''' as long as those two are set.
    ''' </summary>
    Sub DeleteIncapacidad()
        Dim dbConn As SqlConnection
        Dim cmdComm As SqlCommand
        Try
            dbConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dbConn.Open()
            cmdComm = New SqlCommand
            cmdComm.Connection = dbConn
            cmdComm.CommandTimeout = 30000
            cmdComm.CommandType = CommandType.StoredProcedure
            cmdComm.CommandText = "sp_CAP_DeleteIncapacidad_"
            cmdComm.Parameters.Add("@ID_INCAPACIDAD", _ID)
            cmdComm.Parameters.Add("@CLAVE_EMPRESA", _CLAVE_EMPRESA.Trim())
            cmdComm.ExecuteNonQuery()
        Catch ex As Exception
            ' As with the insert, the failure is rethrown so the caller can tell whether the delete succeeded.
            MessageBox.Show("CLS_AUSENTISMO.DeleteIncapacidad : " & ex.Message)
            Throw
        Finally
            dbConn?.Close()
            cmdComm?.Dispose()
            dbConn?.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Shared, so no instance is needed; the single date is passed as both start and end, so the
    ''' procedure receives a range that begins and ends on the same date.
    ''' </summary>
    Shared Function GetAusentismosByTipoAndFecha(ByVal ClaveAusentismo As String,
                                                 ByVal Fecha As DateTime) As DataTable
        Dim dtResult As New DataTable
        Dim dbConn As SqlConnection
        Dim cmdComm As SqlCommand
        Dim daAdapt As SqlDataAdapter
        Try
            dbConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dbConn.Open()
            cmdComm = New SqlCommand
            cmdComm.Connection = dbConn
            cmdComm.CommandTimeout = 30000
            cmdComm.CommandType = CommandType.StoredProcedure
            cmdComm.CommandText = "sp_GRL_GetAusentismosByFecha_ "
            cmdComm.Parameters.Add("@CLAVE_AUSENTISMO", ClaveAusentismo)
            cmdComm.Parameters.Add("@fecha_i", Fecha)
            cmdComm.Parameters.Add("@fecha_f", Fecha)
            ' The connection is already open, so Fill leaves it open afterwards and the Finally
            ' block is what closes it.
            daAdapt = New SqlDataAdapter(cmdComm)
            daAdapt.Fill(dtResult)
            ' If anything in the Try fails, the error is shown and rethrown to the caller.
            Return dtResult
        Catch ex As Exception
            MessageBox.Show("GetAusentismosByTipoAndFecha : " & ex.Message)
            Throw
        Finally
            dbConn?.Close()
            cmdComm?.Dispose()
            dtResult.Dispose()
            daAdapt?.Dispose()
            dbConn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Looks up by worker key alone and passes that key untrimmed, unlike the worker-and-company
    ''' lookup below.
    ''' </summary>
    Shared Function GetIncapacidadesByTrabajador(ByVal ClaveTrabajador As String) As DataTable
        Dim dtResult As New DataTable
        Dim dbConn As SqlConnection
        Dim cmdComm As SqlCommand
        Dim daAdapt As SqlDataAdapter
        Try
            dbConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dbConn.Open()
            cmdComm = New SqlCommand
            cmdComm.Connection = dbConn
            cmdComm.CommandTimeout = 30000
            cmdComm.CommandType = CommandType.StoredProcedure
            cmdComm.CommandText = "sp_GRL_GetTrabajadorIncapacidades_"
            cmdComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            daAdapt = New SqlDataAdapter(cmdComm)
            daAdapt.Fill(dtResult)
            Return dtResult
        Catch ex As Exception
            MessageBox.Show("GetIncapacidadesByTrabajador : " & ex.Message)
            Throw
        Finally
            dbConn?.Close()
            cmdComm?.Dispose()
            dtResult.Dispose()
            daAdapt?.Dispose()
            dbConn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Both keys are trimmed before sending, so " 123 " and "123" find the same worker; a Nothing
    ''' key would fail at Trim and reach the message box and rethrow.
    ''' </summary>
    Shared Function GetIncapacidadesByTrabajadorEmpresa(ByVal ClaveTrabajador As String, ByVal ClaveEmpresa As String) As DataTable
        Dim dtResult As New DataTable
        Dim dbConn As SqlConnection
        Dim cmdComm As SqlCommand
        Dim daAdapt As SqlDataAdapter
        Try
            dbConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dbConn.Open()
            cmdComm = New SqlCommand
            cmdComm.Connection = dbConn
            cmdComm.CommandTimeout = 30000
            cmdComm.CommandType = CommandType.StoredProcedure
            cmdComm.CommandText = "sp_GRL_GetTrabajadorIncapacidadesByEmpresa_"
            cmdComm.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            cmdComm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            daAdapt = New SqlDataAdapter(cmdComm)
            daAdapt.Fill(dtResult)
            Return dtResult
        Catch ex As Exception
            MessageBox.Show("GetIncapacidadesByTrabajadorEmpresa : " & ex.Message)
            Throw
        Finally
            dbConn?.Close()
            cmdComm?.Dispose()
            dtResult.Dispose()
            daAdapt?.Dispose()
            dbConn?.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Declared on the instance but reads only its ID argument, never the object's Id field, so any
    ''' instance gives the same result for the same argument.
    ''' </summary>
    Public Function GetIncapacidadesByID(ByVal ID As Integer) As DataTable
        Dim dtResult As New DataTable
        Dim dbConn As SqlConnection
        Dim cmdComm As SqlCommand
        Dim daAdapt As SqlDataAdapter
        Try
            dbConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            dbConn.Open()
            cmdComm = New SqlCommand
            cmdComm.Connection = dbConn
            cmdComm.CommandTimeout = 30000
            cmdComm.CommandType = CommandType.StoredProcedure
            cmdComm.CommandText = "sp_GRL_GetTrabajadorIncapacidadesByID_"
            cmdComm.Parameters.Add("@ID", ID)
            daAdapt = New SqlDataAdapter(cmdComm)
            daAdapt.Fill(dtResult)
            Return dtResult
        Catch ex As Exception
            MessageBox.Show("GetIncapacidadesByID : " & ex.Message)
            Throw
        Finally
            dbConn?.Close()
            cmdComm?.Dispose()
            dtResult.Dispose()
            daAdapt?.Dispose()
            dbConn?.Dispose()
        End Try
    End Function
End Class
End Namespace
