' Sits between callers and CLS_RelojDataObject for time-clock data: reader configuration per
' company, upkeep of the historical punch records, dashboard punch lists, and the recording of new
' check-ins and check-outs. Nearly every method creates a fresh CLS_RelojDataObject, trims its
' string arguments and forwards the call, so the only state kept between calls is the worker list
' in mTRABAJADORES. The real logic is in the GetNextCheckInCheckOut family. Each one reads the
' worker's last stored punch through the data object and derives the next punch's Tipo, Secuencia
' and FechaOrigen without writing anything. Callers then pass that result to
' ExecuteCheckInOrCheckOut or its _Cap twin, which send Tipo 1 to InsertRegistroEntrada and Tipo 2
' to InsertRegistroSalida.
Imports System.Data.OleDb
Imports System.Data

Public Class CLS_RelojBusinessObject
    ''' <summary>
    ''' Replaced by a new instance at the start of each method, so it carries no data from one call
    ''' to the next; when a method calls another method of this class, it goes on using the instance
    ''' that the inner call created.
    ''' </summary>
    Private m_RelojDAO As CLS_RelojDataObject
    ''' <summary>
    ''' Worker list searched by GetTrabajadorByClave. Nothing in this class fills it; it is set only
    ''' through Trabajadores, and while it is Nothing or empty every lookup returns Nothing.
    ''' </summary>
    Private mTRABAJADORES As List(Of CLS_TrabajadorInfo)

    ''' <summary>
    ''' Setting replaces the list reference, and GetTrabajadorByClave searches whichever list was
    ''' assigned last.
    ''' </summary>
    Public Property Trabajadores() As List(Of CLS_TrabajadorInfo)

        Get
            Return mTRABAJADORES
        End Get

        Set(ByVal value As List(Of CLS_TrabajadorInfo))
            mTRABAJADORES = value
        End Set

    End Property

    ''' <summary>
    ''' Forwards the reloj to the data object and returns its table unchanged; there is no Try
    ''' block, so data-layer exceptions reach the caller with their own type.
    ''' </summary>
    Public Function LoadTransferencia(ByVal mReloj As CLS_RelojInfo) As DataTable
        m_RelojDAO = New CLS_RelojDataObject()
        Return m_RelojDAO.LoadTransferencia(mReloj)
    End Function

    ''' <summary>
    ''' Returns whatever the data object yields for this reloj and date, typed as Object, so the
    ''' caller must know the concrete result type to use it.
    ''' </summary>
    Public Function TransferenciaChecadas(ByVal mReloj As CLS_RelojInfo, ByVal Fecha As DateTime) As Object
        m_RelojDAO = New CLS_RelojDataObject()
        Return m_RelojDAO.TransferenciaChecadas(mReloj, Fecha)
    End Function

#Region "Dashboard"

#Region "Checador"

    ''' <summary>
    ''' Obtiene las fechas registradas para los relojes con folios
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFechasRelojHistorico() As DataTable
        ' Failures are rethrown as a new plain Exception that carries only the original message,
        ' with no inner exception, so callers can tell errors apart only by their text.
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GetFechasRelojHistorico()
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Obtiene las checadas por fecha y operacion
    ''' </summary>
    ''' <param name="fi">fecha inicio del historico</param>
    ''' <param name="ff">fecha fin del historico</param>
    ''' <param name="CveTrab">clave del tbajador</param>
    ''' <param name="Operacion">tipo de operacion, checkin, checkout</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRegistrosRelojHistorico(ByVal fi As Date, ByVal ff As Date, ByVal CveTrab As String, ByVal Operacion As String) As DataTable
        ' Both codes are trimmed before the query; a Nothing CveTrab or Operacion makes Trim
        ' throw, and that surfaces through the Catch as a plain Exception.
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GetRegistrosRelojHistorico(fi, ff, CveTrab.Trim(), Operacion.Trim())
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Regenera los registros checados
    ''' </summary>
    ''' <param name="RegeneraID">Identificador si es regeneracion, si = 0 levanta desde respaldo</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreaRegistrosRelojHistorico(ByVal RegeneraID As String) As Integer
        ' The ID is trimmed, so " 0 " and "0" reach the data object identically. The 0 returned
        ' only signals that no exception occurred, since any failure leaves through the Catch.
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            m_RelojDAO.CreaRegistrosRelojHistorico(RegeneraID.Trim())
            Return 0
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Regresa los registro eliminados en checadas_hc
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RegresarRegistrosRelojHistorico() As Integer
        ' Same shape as CreaRegistrosRelojHistorico: the result is always 0 when the method
        ' returns at all, and errors surface only as exceptions.
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            m_RelojDAO.RegresarRegistrosRelojHistorico()
            Return 0
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Depura los registros duplicados
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DepurarRegistrosRelojHistorico() As Integer
        ' Returns 0 once the data object's clean-up finishes, so a caller cannot learn from this
        ' value how many rows were affected.
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            m_RelojDAO.DepurarRegistrosRelojHistorico()
            Return 0
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function


#End Region

#End Region

#Region "Configuraciones de reloj"

    ''' <summary>
    ''' Graba el reloj seleccionado en la configuracion local
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Se usa desde seleccion de clave del reloj en el dashboard (control de acceso)</remarks>
    Public Function GrabaRelojSelActivo(ByVal CveRel As String, ByVal Valor As String, ByVal NombrePc As String) As DataTable
        ' All three keys are trimmed so that padded input still matches stored keys; the method
        ' name is prefixed to the error message so the failing call can be identified.
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GrabaRelojSelActivo(CveRel.Trim(), Valor.Trim(), NombrePc.Trim())
        Catch ex As Exception
            Throw New Exception("GrabaRelojSelActivo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Graba el reloj seleccionado en la configuracion local
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Se usa desde seleccion de clave del reloj en el dashboard (control de acceso)</remarks>
    Public Function GrabaRelojSeleccionado(ByVal CveRel As String) As DataTable
        ' Trims the clave and returns the data object's table; the error prefix names this method.
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GrabaRelojSeleccionado(CveRel.Trim())
        Catch ex As Exception
            Throw New Exception("GrabaRelojSeleccionado : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el reloj seleccionado
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Se usa desde seleccion de clave del reloj en el dashboard (control de acceso)</remarks>
    Public Function GetRelojSeleccionado() As DataTable
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GetRelojSeleccionado()
        Catch ex As Exception
            Throw New Exception("GetRelojSeleccionado : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Makes exactly the same data object call as GetConfiguracionesReloj; only the error prefix
    ''' differs.
    ''' </summary>
    Public Function GetCatalogoLectores() As DataTable
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GetConfiguracionesReloj()
        Catch ex As Exception
            Throw New Exception("GetCatalogoLectores : " + ex.Message)
        End Try
    End Function

    Public Function GetCatalogoCompaniasPfl() As DataTable
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GetCatalogoCompaniasPfl()
        Catch ex As Exception
            Throw New Exception("GetCatalogoCompaniasPfl : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene si el trabajador existe por clave
    ''' </summary>
    ''' <param name="empresa">clave de la empresa</param>
    ''' <param name="clave">clave del trabajador</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetExisteClave(ByVal empresa As String, ByVal clave As String) As Boolean
        ' Both empresa and clave are trimmed so that padded keys still match; the Boolean comes
        ' straight from the data object.
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GetExisteClave(empresa.Trim(), clave.Trim())
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function


    Public Function GetSumaRegistros(ByVal id As Integer) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GetSumaRegistros(id)
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Only empresa is trimmed; CveReloj goes through as given, so a padded reloj key reaches the
    ''' data object with its spaces.
    ''' </summary>
    Public Function GetSumaRegistrosByEmpresa(ByVal empresa As String, ByVal CveReloj As String) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GetSumaRegistrosByEmpresa(empresa.Trim(), CveReloj)
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Chooses between insert and update by first looking the reloj up by Clave. A Nothing result
    ''' means there is no stored configuration, so InsertConfiguracion runs; otherwise
    ''' UpdateConfiguracion overwrites the stored one. The lookup replaces m_RelojDAO, so the write
    ''' uses the instance that the lookup created.
    ''' </summary>
    Public Function SaveConfiguracionReloj(ByVal RelojInfo As CLS_RelojInfo) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            If Me.GetConfiguracionRelojByClave(RelojInfo.Clave) Is Nothing Then
                m_RelojDAO.InsertConfiguracion(RelojInfo)
            Else
                m_RelojDAO.UpdateConfiguracion(RelojInfo)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Makes the same insert-or-update choice, but checks existence within one empresa with both
    ''' keys trimmed; the write itself receives only RelojInfo, not empresa.
    ''' </summary>
    Public Function SaveConfiguracionRelojByEmpresa(ByVal empresa As String, ByVal RelojInfo As CLS_RelojInfo) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            If Me.GetConfiguracionRelojByClaveByEmpresa(empresa.Trim(), RelojInfo.Clave.Trim()) Is Nothing Then
                m_RelojDAO.InsertConfiguracion(RelojInfo)
            Else
                m_RelojDAO.UpdateConfiguracion(RelojInfo)
            End If

        Catch ex As Exception
            Throw New Exception("SaveConfiguracionRelojByEmpresa: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deletes by RelojInfo.Id alone, so Clave and the object's other fields play no part; the
    ''' result is the data object's return value.
    ''' </summary>
    Public Function DeleteConfiguracionReloj(ByVal RelojInfo As CLS_RelojInfo) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.DeleteConfiguracion(RelojInfo.Id)

        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Scopes the delete by the trimmed empresa as well as by Id.
    ''' </summary>
    Public Function DeleteConfiguracionRelojByEmpresa(ByVal empresa As String, ByVal RelojInfo As CLS_RelojInfo) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.DeleteConfiguracionByEmpresa(empresa.Trim(), RelojInfo.Id)

        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Clave is passed untrimmed here, unlike in the ByEmpresa variant; SaveConfiguracionReloj
    ''' treats a Nothing result as meaning the reloj is not yet configured.
    ''' </summary>
    Public Function GetConfiguracionRelojByClave(ByVal ClaveReloj As String) As CLS_RelojInfo
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.GetConfiguracionReloj(ClaveReloj)

        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    Public Function GetConfiguracionRelojByClaveByEmpresa(ByVal empresa As String, ByVal ClaveReloj As String) As CLS_RelojInfo
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            ' Both keys are trimmed, and the error prefix marks the message as coming from this
            ' layer's method.
            Return m_RelojDAO.GetConfiguracionRelojByEmpresa(empresa.Trim(), ClaveReloj.Trim())

        Catch ex As Exception
            Throw New Exception("BLL.GetConfiguracionRelojByClaveByEmpresa: " + ex.Message)
        End Try
    End Function

    Public Function GetConfiguracionesReloj() As DataTable
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.GetConfiguracionesReloj()

        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    Public Function GetConfiguracionesRelojByEmpresa(ByVal CveEmp As String) As DataTable
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.GetConfiguracionesRelojByEmpresa(CveEmp.Trim())

        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    Public Function GetEmpresasReloj() As DataTable
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.GetEmpresasReloj()

        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Estado is passed through untrimmed, unlike most keys in this class.
    ''' </summary>
    Public Function GetConfiguracionesRelojActivos(ByVal Estado As String) As DataTable
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.GetConfiguracionesRelojActivos(Estado)

        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

#End Region

#Region "Checadas send and receive"

    ''' <summary>
    ''' Returns the data object's list directly without storing it in mTRABAJADORES; there is no Try
    ''' block, so exceptions keep their original type.
    ''' </summary>
    Public Function GetTrabajadoresVigentes(ByVal ClaveTrabajador As String) As List(Of CLS_TrabajadorInfo)
        m_RelojDAO = New CLS_RelojDataObject()
        Return m_RelojDAO.GetTrabajadoresActivos(ClaveTrabajador.Trim)
    End Function

    ''' <summary>
    ''' Search key shared with ExisteTrabajadorByClave. List.Find passes only each element to the
    ''' predicate, so the wanted clave travels through this field and must be set right before Find.
    ''' </summary>
    Private m_ClaveTrabajador As Integer

    Public Function GetTrabajadorByClave(ByVal ClaveTrabajador As String) As CLS_TrabajadorInfo
        ' Stays Nothing when the cached list is Nothing or empty, or when no element matches.
        Dim mTrabajador As CLS_TrabajadorInfo = Nothing

        If Not mTRABAJADORES Is Nothing AndAlso mTRABAJADORES.Count > 0 Then
            ' CInt raises an exception for a non-numeric clave and turns "007" into 7, so leading
            ' zeros and spaces don't prevent a match with a stored clave of 7.
            m_ClaveTrabajador = CInt(ClaveTrabajador.Trim())

            mTrabajador = mTRABAJADORES.Find(AddressOf ExisteTrabajadorByClave)
        End If

        Return mTrabajador
    End Function

    Public Function GetLastCheckInCheckOut() As DataTable
        m_RelojDAO = New CLS_RelojDataObject()
        Return m_RelojDAO.GetLastCheckInCkeckOut()
    End Function

    Public Function GetLastContratosTable(ByVal CveTrab As String) As DataTable
        m_RelojDAO = New CLS_RelojDataObject()
        Return m_RelojDAO.GetLastContratosTable(CveTrab.Trim())
    End Function

    ''' <summary>
    ''' This method and the RelojChecador and _Cap variants below differ only in which data object
    ''' method they call; each creates its own data object and has no Try block.
    ''' </summary>
    Public Function GetMovimientosDia(ByVal ClaveLector As String, ByVal MostrarRegistros As Integer) As DataTable
        m_RelojDAO = New CLS_RelojDataObject()
        Return m_RelojDAO.GetMovimientosDia(ClaveLector, MostrarRegistros)
    End Function

    Public Function GetMovimientosDiaRelojChecador(ByVal ClaveLector As String, ByVal MostrarRegistros As Integer) As DataTable
        m_RelojDAO = New CLS_RelojDataObject()
        Return m_RelojDAO.GetMovimientosDiaRelojChecador(ClaveLector, MostrarRegistros)
    End Function
    Public Function GetMovimientosDiaRelojChecador_Cap(ByVal ClaveLector As String, ByVal MostrarRegistros As Integer) As DataTable
        m_RelojDAO = New CLS_RelojDataObject()
        Return m_RelojDAO.GetMovimientosDiaRelojChecador_Cap(ClaveLector, MostrarRegistros)
    End Function
    ''' <summary>
    ''' Rethrows the caught exception object itself, so callers see the data layer's exception type
    ''' rather than a wrapped one.
    ''' </summary>
    Public Function GetPersonalMessageByTrabajador(ByVal TrabajadorInfo As CLS_TrabajadorInfo) As String
        Try
            m_RelojDAO = New CLS_RelojDataObject()
            Return m_RelojDAO.GetPersonalMessageByTrabajador(TrabajadorInfo)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores the punch in two steps: first the general record, then a record chosen by Tipo. Tipo
    ''' 1 also goes to InsertRegistroEntrada, Tipo 2 to InsertRegistroSalida, and any other Tipo is
    ''' written only to the general record. The returned value is the result of
    ''' InsertRegistroChecada; the results of the follow-up inserts are discarded.
    ''' </summary>
    Public Function ExecuteCheckInOrCheckOut(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            ' A Nothing ChecadaInfo or an empty ClaveTrabajador skips all writes, and the function
            ' then returns Integer's default value, 0.
            If Not ChecadaInfo Is Nothing AndAlso Not ChecadaInfo.ClaveTrabajador = String.Empty Then
                m_RelojDAO = New CLS_RelojDataObject()

                ' The general record is written first, so if the entry or exit insert throws, the
                ' general row has already been sent.
                Dim newIns As Integer = m_RelojDAO.InsertRegistroChecada(ChecadaInfo)

                If ChecadaInfo.Tipo = 1 Then
                    m_RelojDAO.InsertRegistroEntrada(ChecadaInfo)
                ElseIf ChecadaInfo.Tipo = 2 Then
                    m_RelojDAO.InsertRegistroSalida(ChecadaInfo)
                End If


                Return newIns
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as ExecuteCheckInOrCheckOut but calls the _Cap data object methods;
    ''' GetNextCheckInCheckOut_Cap is the counterpart whose last-punch lookup also uses the _Cap
    ''' method.
    ''' </summary>
    Public Function ExecuteCheckInOrCheckOut_Cap(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            If Not ChecadaInfo Is Nothing AndAlso Not ChecadaInfo.ClaveTrabajador = String.Empty Then
                m_RelojDAO = New CLS_RelojDataObject()

                Dim newIns As Integer = m_RelojDAO.InsertRegistroChecada_Cap(ChecadaInfo)

                If ChecadaInfo.Tipo = 1 Then
                    m_RelojDAO.InsertRegistroEntrada_Cap(ChecadaInfo)
                ElseIf ChecadaInfo.Tipo = 2 Then
                    m_RelojDAO.InsertRegistroSalida_Cap(ChecadaInfo)
                End If


                Return newIns
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Forces Tipo 1 and sets both dates to today's date at midnight, writing into the caller's
    ''' object. Hora and Secuencia are left as the caller set them, and only the general record is
    ''' written, not InsertRegistroEntrada.
    ''' </summary>
    Public Function PerformCheckIn(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            ChecadaInfo.Tipo = 1
            ChecadaInfo.Fecha = Now().Date
            ChecadaInfo.FechaOrigen = Now().Date

            Return m_RelojDAO.InsertRegistroChecada(ChecadaInfo)
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Mirror of PerformCheckIn with Tipo 2; the caller's object is modified in the same way.
    ''' </summary>
    Public Function PerformCheckOut(ByVal ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            ChecadaInfo.Tipo = 2
            ChecadaInfo.Fecha = Now().Date
            ChecadaInfo.FechaOrigen = Now().Date

            Return m_RelojDAO.InsertRegistroChecada(ChecadaInfo)
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Builds the next punch for a worker by reading the last one stored for this reloj and
    ''' switching the type. A Modelo of 1 or less takes the local clock; otherwise a TomarFecha of 0
    ''' takes FechaServer and any other value takes FechaLector. With no previous punch the result
    ''' is Tipo 1, Secuencia 1. Nothing is written here; the caller stores the result.
    ''' </summary>
    Public Function GetNextCheckInCheckOut(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal HrsCorte As Integer, ByVal FechaLector As DateTime, ByVal Modelo As Integer, ByVal TomarFecha As Integer, ByVal FechaServer As DateTime, ByVal ClaveReloj As String) As CLS_ChecadaInfo
        Try
            Dim newChecada As CLS_ChecadaInfo
            Dim LastChecada As CLS_ChecadaInfo
            m_RelojDAO = New CLS_RelojDataObject()

            newChecada = New CLS_ChecadaInfo()
            newChecada.ClaveTrabajador = TrabajadorInfo.Clave
            newChecada.ClaveTurno = TrabajadorInfo.ClaveTurno
            newChecada.ClaveEmpresa = TrabajadorInfo.ClaveCompania
            If Modelo <= 1 Then
                newChecada.Fecha = Now
                newChecada.FechaOrigen = Now
                newChecada.Hora = Format(Now, "HH:mm")
            Else
                If TomarFecha = 0 Then
                    newChecada.Fecha = FechaServer
                    newChecada.FechaOrigen = FechaServer
                    newChecada.Hora = Format(FechaServer, "HH:mm")
                Else
                    newChecada.Fecha = FechaLector
                    newChecada.FechaOrigen = FechaLector
                    newChecada.Hora = Format(FechaLector, "HH:mm")
                End If
            End If


            ' The lookup receives newChecada before ClaveLector is set on it; the reloj key
            ' travels as a separate trimmed argument instead.
            LastChecada = m_RelojDAO.GetLastCheckInCkeckOutByTrabajadorByFecha(TrabajadorInfo, newChecada, ClaveReloj.Trim())

            newChecada.ClaveLector = ClaveReloj.Trim()

            If Not LastChecada Is Nothing Then
                Dim lastDate As Date = LastChecada.Fecha
                Dim newDate As Date = newChecada.Fecha
                Dim newFechaOriginal As Date
                Dim lastSecuencia As Integer = LastChecada.Secuencia
                Dim newMovement As Integer = LastChecada.Tipo

                ' Switches the type: a last Tipo of 1 gives 2, and anything else gives 1. An entry
                ' gets the next Secuencia and its own FechaOrigen; an exit keeps the last
                ' Secuencia and inherits the previous punch's FechaOrigen. For example, last Tipo
                ' 1 with Secuencia 3 gives Tipo 2, Secuencia 3, while last Tipo 2 with Secuencia 3
                ' gives Tipo 1, Secuencia 4.
                newMovement = IIf(newMovement = 1, 2, 1)
                lastSecuencia = IIf(newMovement = 1, lastSecuencia + 1, lastSecuencia)

                newFechaOriginal = IIf(newMovement = 1, newChecada.FechaOrigen, LastChecada.FechaOrigen)

                ' A HrsCorte of zero or less turns the cut-off off. Otherwise a gap of more than
                ' HrsCorte whole hours, in either direction, forces an entry with a higher
                ' Secuencia. For example, with HrsCorte 12, a last entry at 06:00 and a new punch
                ' at 20:00 give a 14-hour gap, so what would have been an exit with Secuencia 3
                ' becomes an entry with Secuencia 4.
                If HrsCorte > 0 Then
                    Dim dif As Long = DateDiff(DateInterval.Hour, lastDate, newDate)

                    If Math.Abs(dif) > HrsCorte Then
                        newMovement = 1
                        lastSecuencia = lastSecuencia + 1
                        newFechaOriginal = newChecada.Fecha
                    End If
                End If

                newChecada.Tipo = newMovement
                newChecada.FechaOrigen = newFechaOriginal
                newChecada.Secuencia = lastSecuencia
            Else
                newChecada.Tipo = 1
                newChecada.Secuencia = 1
            End If

            Return newChecada
        Catch ex As Exception
            Throw New Exception("GetNextCheckInCheckOut : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Line-for-line copy of GetNextCheckInCheckOut whose only differences are the _Cap last-punch
    ''' lookup and the error prefix; any change to the sequencing rules has to be made in both.
    ''' </summary>
    Public Function GetNextCheckInCheckOut_Cap(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal HrsCorte As Integer, ByVal FechaLector As DateTime, ByVal Modelo As Integer, ByVal TomarFecha As Integer, ByVal FechaServer As DateTime, ByVal ClaveReloj As String) As CLS_ChecadaInfo
        Try
            Dim newChecada As CLS_ChecadaInfo
            Dim LastChecada As CLS_ChecadaInfo
            m_RelojDAO = New CLS_RelojDataObject()

            newChecada = New CLS_ChecadaInfo()
            newChecada.ClaveTrabajador = TrabajadorInfo.Clave
            newChecada.ClaveTurno = TrabajadorInfo.ClaveTurno
            newChecada.ClaveEmpresa = TrabajadorInfo.ClaveCompania
            If Modelo <= 1 Then
                newChecada.Fecha = Now
                newChecada.FechaOrigen = Now
                newChecada.Hora = Format(Now, "HH:mm")
            Else
                If TomarFecha = 0 Then
                    newChecada.Fecha = FechaServer
                    newChecada.FechaOrigen = FechaServer
                    newChecada.Hora = Format(FechaServer, "HH:mm")
                Else
                    newChecada.Fecha = FechaLector
                    newChecada.FechaOrigen = FechaLector
                    newChecada.Hora = Format(FechaLector, "HH:mm")
                End If
            End If


            LastChecada = m_RelojDAO.GetLastCheckInCkeckOutByTrabajadorByFecha_Cap(TrabajadorInfo, newChecada, ClaveReloj.Trim())

            newChecada.ClaveLector = ClaveReloj.Trim()

            If Not LastChecada Is Nothing Then
                Dim lastDate As Date = LastChecada.Fecha
                Dim newDate As Date = newChecada.Fecha
                Dim newFechaOriginal As Date
                Dim lastSecuencia As Integer = LastChecada.Secuencia
                Dim newMovement As Integer = LastChecada.Tipo

                newMovement = IIf(newMovement = 1, 2, 1)
                lastSecuencia = IIf(newMovement = 1, lastSecuencia + 1, lastSecuencia)

                newFechaOriginal = IIf(newMovement = 1, newChecada.FechaOrigen, LastChecada.FechaOrigen)

                If HrsCorte > 0 Then
                    Dim dif As Long = DateDiff(DateInterval.Hour, lastDate, newDate)

                    If Math.Abs(dif) > HrsCorte Then
                        newMovement = 1
                        lastSecuencia = lastSecuencia + 1
                        newFechaOriginal = newChecada.Fecha
                    End If
                End If

                newChecada.Tipo = newMovement
                newChecada.FechaOrigen = newFechaOriginal
                newChecada.Secuencia = lastSecuencia
            Else
                newChecada.Tipo = 1
                newChecada.Secuencia = 1
            End If

            Return newChecada
        Catch ex As Exception
            Throw New Exception("GetNextCheckInCheckOut_Cap : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant without a server date or reloj key. When Modelo is above 1 and TomarFecha is 0 it
    ''' uses the local clock, the last-punch lookup gets an empty reloj key, and ClaveLector is not
    ''' set on the result. It also drops repeats: a new punch in the same minute as the last one
    ''' returns Nothing.
    ''' </summary>
    Public Function GetNextCheckInCheckOutEx(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal HrsCorte As Integer, ByVal FechaLector As DateTime, ByVal Modelo As Integer, ByVal TomarFecha As Integer) As CLS_ChecadaInfo
        Try
            Dim newChecada As CLS_ChecadaInfo
            Dim LastChecada As CLS_ChecadaInfo
            m_RelojDAO = New CLS_RelojDataObject()

            newChecada = New CLS_ChecadaInfo()
            newChecada.ClaveTrabajador = TrabajadorInfo.Clave
            newChecada.ClaveTurno = TrabajadorInfo.ClaveTurno
            newChecada.ClaveEmpresa = TrabajadorInfo.ClaveCompania

            If Modelo <= 1 Then
                newChecada.Fecha = Now
                newChecada.FechaOrigen = Now
                newChecada.Hora = Format(Now, "HH:mm")
            Else
                If TomarFecha = 0 Then
                    newChecada.Fecha = Now
                    newChecada.FechaOrigen = Now
                    newChecada.Hora = Format(Now, "HH:mm")
                Else
                    newChecada.Fecha = FechaLector
                    newChecada.FechaOrigen = FechaLector
                    newChecada.Hora = Format(FechaLector, "HH:mm")
                End If
            End If

            LastChecada = m_RelojDAO.GetLastCheckInCkeckOutByTrabajadorByFecha(TrabajadorInfo, newChecada, "")

            If Not LastChecada Is Nothing Then
                ' Rebuilds both timestamps from the date part plus Hora, which must be "HH:mm"
                ' with a two-digit hour and minute; a shorter string makes Substring throw and a
                ' non-number makes CInt throw. Seconds are dropped, so the comparisons below work
                ' at minute precision.
                Dim lastDate As Date = New Date(LastChecada.Fecha.Year, LastChecada.Fecha.Month, LastChecada.Fecha.Day, CInt(LastChecada.Hora.Substring(0, 2)), CInt(LastChecada.Hora.Substring(3, 2)), 0) '07/22/2016 21:52:00
                Dim newDate As Date = New Date(newChecada.Fecha.Year, newChecada.Fecha.Month, newChecada.Fecha.Day, CInt(newChecada.Hora.Substring(0, 2)), CInt(newChecada.Hora.Substring(3, 2)), 0) '07/22/2016 21:52:00

                Dim newFechaOriginal As Date
                Dim lastSecuencia As Integer = LastChecada.Secuencia
                Dim newMovement As Integer = LastChecada.Tipo

                newMovement = IIf(newMovement = 1, 2, 1)
                lastSecuencia = IIf(newMovement = 1, lastSecuencia + 1, lastSecuencia)

                newFechaOriginal = IIf(newMovement = 1, newChecada.FechaOrigen, LastChecada.FechaOrigen)

                If HrsCorte > 0 Then
                    Dim dif As Long = DateDiff(DateInterval.Hour, lastDate, newDate)

                    If Math.Abs(dif) > HrsCorte Then
                        newMovement = 1
                        lastSecuencia = lastSecuencia + 1
                        newFechaOriginal = newChecada.Fecha
                    End If
                End If

                newChecada.Tipo = newMovement
                newChecada.FechaOrigen = newFechaOriginal
                newChecada.Secuencia = lastSecuencia

                ' Because both stamps are cut to the minute, 21:52:05 and 21:52:50 give 0 and the
                ' punch is discarded as a repeat, along with the Tipo and Secuencia just set;
                ' 21:52 and 21:53 give 1 and the punch is kept.
                Dim minDiff As Integer = CInt(Math.Abs(DateDiff(DateInterval.Minute, newDate, lastDate)))

                If minDiff = 0 Then
                    newChecada = Nothing
                End If
            Else
                newChecada.Tipo = 1
                newChecada.Secuencia = 1
            End If

            Return newChecada
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Here the caller supplies Tipo, and FechaLector is always used. An entry looks up the last
    ''' punch by date, and any other type looks it up by type and date. An exact repeat of clave,
    ''' Fecha and Hora returns Nothing. With no previous punch the result is forced to Tipo 1,
    ''' Secuencia 1, whatever Tipo was passed.
    ''' </summary>
    Public Function GetNextCheckInCheckOutEx2(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal HrsCorte As Integer, ByVal FechaLector As DateTime, ByVal Modelo As Integer, ByVal TomarFecha As Integer, ByVal Tipo As Integer) As CLS_ChecadaInfo
        Try
            Dim newChecada As CLS_ChecadaInfo
            Dim LastChecada As CLS_ChecadaInfo
            m_RelojDAO = New CLS_RelojDataObject()

            newChecada = New CLS_ChecadaInfo()
            newChecada.ClaveTrabajador = TrabajadorInfo.Clave
            newChecada.ClaveTurno = TrabajadorInfo.ClaveTurno
            newChecada.ClaveEmpresa = TrabajadorInfo.ClaveCompania

            newChecada.Tipo = Tipo
            newChecada.Secuencia = 1

            newChecada.Fecha = FechaLector
            newChecada.FechaOrigen = FechaLector
            newChecada.Hora = Format(FechaLector, "HH:mm")

            If Tipo = 1 Then
                LastChecada = m_RelojDAO.GetLastCheckInCkeckOutByTrabajadorByFecha(TrabajadorInfo, newChecada, "")
            Else
                LastChecada = m_RelojDAO.GetLastCheckInCkeckOutByTrabajadorTipoByFecha(TrabajadorInfo, newChecada)
            End If

            If Not LastChecada Is Nothing Then
                ' Fecha is compared as a full DateTime, including seconds, while Hora is compared
                ' as text, so all three must match for the punch to be dropped as a repeat.
                If LastChecada.ClaveTrabajador <> newChecada.ClaveTrabajador OrElse LastChecada.Fecha <> newChecada.Fecha OrElse LastChecada.Hora <> newChecada.Hora Then
                    Dim lastDate As Date = New Date(LastChecada.Fecha.Year, LastChecada.Fecha.Month, LastChecada.Fecha.Day, CInt(LastChecada.Hora.Substring(0, 2)), CInt(LastChecada.Hora.Substring(3, 2)), 0) '07/22/2016 21:52:00
                    Dim newDate As Date = New Date(newChecada.Fecha.Year, newChecada.Fecha.Month, newChecada.Fecha.Day, CInt(newChecada.Hora.Substring(0, 2)), CInt(newChecada.Hora.Substring(3, 2)), 0) '07/22/2016 21:52:00

                    ' An entry takes the last Secuencia plus one and keeps its own FechaOrigen;
                    ' any other type stays on the last Secuencia and inherits that punch's
                    ' FechaOrigen.
                    newChecada.Secuencia = IIf(newChecada.Tipo = 1, LastChecada.Secuencia + 1, LastChecada.Secuencia)
                    newChecada.FechaOrigen = IIf(newChecada.Tipo = 1, newChecada.FechaOrigen, LastChecada.FechaOrigen)

                    Dim dif As Long

                    ' For an exit only, a gap of 24 hours or more from the last punch starts a new
                    ' Secuencia dated at this punch; for example, a last punch at Monday 08:00 and
                    ' an exit at Tuesday 09:00 are 25 hours apart. Unlike HrsCorte in the other
                    ' variants, this threshold is fixed, and the Tipo stays 2.
                    If newChecada.Tipo = 2 Then
                        dif = DateDiff(DateInterval.Hour, lastDate, newDate)

                        If Math.Abs(dif) >= 24 Then
                            newChecada.Secuencia = LastChecada.Secuencia + 1
                            newChecada.FechaOrigen = newChecada.Fecha
                        End If
                    End If
                Else
                    newChecada = Nothing
                End If
            Else
                newChecada.Tipo = 1
                newChecada.Secuencia = 1
            End If

            Return newChecada
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Predicate for List.Find. It converts the element's Clave with CDbl and compares it to
    ''' m_ClaveTrabajador, so the key must be set beforehand, and a non-numeric Clave in the list
    ''' throws during the search.
    ''' </summary>
    Private Function ExisteTrabajadorByClave(ByVal Trabajador As CLS_TrabajadorInfo) As Boolean
        Return CDbl(Trabajador.Clave) = m_ClaveTrabajador
    End Function

#End Region

#Region "Checadas_Tbcheca"
    ''' <summary>
    ''' No Try block, so data-layer exceptions pass through with their own type.
    ''' </summary>
    Public Function GetTrabTBCHECA() As DataTable
        m_RelojDAO = New CLS_RelojDataObject()
        Return m_RelojDAO.GetTrabTBCHECA()

    End Function


    Public Function DeleteTrabTBCHECA(ByVal idReg As Integer) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.DeleteTrabTBCHECA(idReg)

        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Passes the full DateTime, time of day included, to the data object and returns its Integer.
    ''' </summary>
    Public Function GetIDImagenFestivosByFecha(ByVal Fecha As DateTime) As Integer
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.GetIDImagenFestivosByFecha(Fecha)
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

    ''' <summary>
    ''' Trims both clave and Sexo before the lookup; a Nothing argument makes Trim throw, and that
    ''' surfaces as a plain Exception.
    ''' </summary>
    Public Function GetProcedeDiaMDiaP(ByVal ClaveTrabajador As String, Sexo As String) As Boolean
        Try
            m_RelojDAO = New CLS_RelojDataObject()

            Return m_RelojDAO.GetProcedeDiaMDiaP(ClaveTrabajador.Trim(), Sexo.Trim())
        Catch ex As Exception
            Throw New Exception(ex.Message + "")
        End Try
    End Function

End Class
