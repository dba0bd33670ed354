' Reads and writes worker loans and their payments through SQL Server stored procedures, and moves
' one worker's loans to another worker and company. One instance holds one loan and one payment at
' a time in its private fields. The properties fill those fields, and each parameterless Load,
' Insert, Update or Delete method hands them to a private overload of the same name. Each database
' method opens its own connection from gCONFIG.CONN_STRING_SIST and closes it before returning.
' The list methods return a filled DataTable and leave the fields alone. Errors are shown in a
' message box and swallowed, except in the two Load methods, which rethrow.
Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Loan and payment share the _fecha and _descripcion fields, and LoadAbono rewrites _id_prestamo,
''' so loading or editing one record changes what the other's Insert or Update will send.
''' </summary>
Public Class CLS_PRESTAMOS

   ''' <summary>
   ''' Loan key read by LoadPrestamo, UpdateTrabajadorPrestamo and DeleteTrabajadorPrestamo, and
   ''' also sent as the parent loan by InsertTrabajadorAbono and UpdateTrabajadorAbono; it stays 0
   ''' until IDPrestamo or LoadAbono sets it.
   ''' </summary>
   Private _id_prestamo As Integer
   Private _clave_trabajador As String
   Private _clave_concepto As String
   Private _nombre_concepto As String
   ''' <summary>
   ''' Shared by loan and payment: LoadPrestamo and LoadAbono both overwrite it, and both inserts
   ''' and updates send it.
   ''' </summary>
   Private _fecha As Date
   Private _estado As String
   Private _importe As Double
   Private _tipo_interes As String
   Private _interes As Double
   Private _descuento As Double
   Private _saldo As Double
   Private _numero_cheque As String
   ''' <summary>
   ''' Shared by loan and payment in the same way as _fecha, so a loaded payment's description
   ''' replaces the loan's.
   ''' </summary>
   Private _descripcion As String
   ''' <summary>
   ''' Payment key read by LoadAbono, UpdateTrabajadorAbono and DeleteTrabajadorAbono; no method
   ''' here reads it from the database, so only the IDAbono property sets it.
   ''' </summary>
   Private _id_abono As Integer
   Private _clave_periodo As String
   Private _tipo_nomina As String
   Private _abono As Double
   Private _tipo_movimiento As String
   ''' <summary>
   ''' Only InsertTrabajadorPrestamo sends this, after Trim; LoadPrestamo does not fill it and
   ''' UpdateTrabajadorPrestamo does not send it.
   ''' </summary>
   Private _CveEmpresa As String

   ''' <summary>
   ''' All five arguments are trimmed before they are sent, so a Nothing argument throws inside
   ''' Trim, lands in the Catch and makes the function return Nothing. The returned table holds
   ''' whatever result set the procedure yields.
   ''' </summary>
   Public Function TransferenciaPrestamosByTrabajador(ByVal CveTrabOrigen As String, ByVal CveEmpOrigen As String, ByVal CveTrabDestino As String, ByVal CveEmpDestino As String, ByVal TransferAbonos As String) As DataTable

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Dim daAdaptador As SqlClient.SqlDataAdapter
      Dim oDs As New DataTable
      Try

         ' A new connection per call keeps no state between calls; the Finally block closes and
         ' disposes it on both the success and the failure path.
         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         ' CommandTimeout counts seconds, so 30000 lets a stalled procedure run 30000 / 3600 ≈ 8
         ' hours 20 minutes before the command gives up.
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_PRES_TransferenciaPrestamosByTrabajador_"
         ' Parameters.Add(name, value) infers each parameter's SQL type from the .NET type of the
         ' value, so the trimmed strings go as character data.
         objComando.Parameters.Add("@CVETRABORIGEN", CveTrabOrigen.Trim)
         objComando.Parameters.Add("@CVEEMPORIGEN", CveEmpOrigen.Trim)
         objComando.Parameters.Add("@CVETRABDESTINO", CveTrabDestino.Trim)
         objComando.Parameters.Add("@CVEEMPDESTINO", CveEmpDestino.Trim)
         objComando.Parameters.Add("@TRANSFERABONOS", TransferAbonos.Trim)

         'Se ejecuta la consulta y se llena un DataTable
         daAdaptador = New SqlClient.SqlDataAdapter(objComando)
         ' The connection is already open, so Fill leaves it open, and the Finally block is what
         ' closes it.
         daAdaptador.Fill(oDs)

         ' The returned table is captured before Finally runs, so the caller receives the same
         ' DataTable instance on which oDs.Dispose() has just been called.
         Return oDs

      Catch ex As Exception
         ' After the message box no Return runs, so the function ends with its default value and
         ' the caller gets Nothing rather than an empty table.
         MessageBox.Show("TranferenciaPrestamosByTrabajador : " & ex.Message)
      Finally
         ' The null-conditional calls cover a failure in the constructor or in Open, when the
         ' command and adapter are still Nothing.
         objConexion?.Close()
         objComando?.Dispose()
         oDs.Dispose()
         daAdaptador?.Dispose()
         objConexion?.Dispose()

      End Try

   End Function


   ''' <summary>
   ''' Only Trabajador is trimmed. Estado goes as an Integer unchanged, even though the loan's own
   ''' estado field is held as a String.
   ''' </summary>
   Public Function GetPrestamosByTrabajador(ByVal Trabajador As String, ByVal Estado As Integer) As DataTable

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Dim daAdaptador As SqlClient.SqlDataAdapter
      Dim oDs As New DataTable
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_GRL_GetPrestamosByTrabajador_"
         ' A Nothing Trabajador throws in Trim before the procedure runs, shows the message and
         ' returns Nothing.
         objComando.Parameters.Add("@CLAVE_TRABAJADOR", Trabajador.Trim)
         objComando.Parameters.Add("@ESTADO", Estado)

         'Se ejecuta la consulta y se llena un DataTable
         daAdaptador = New SqlClient.SqlDataAdapter(objComando)
         daAdaptador.Fill(oDs)

         Return oDs

      Catch ex As Exception
         MessageBox.Show("GetPrestamosByTrabajador : " & ex.Message)
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         oDs.Dispose()
         daAdaptador?.Dispose()
         objConexion?.Dispose()

      End Try

   End Function

   ''' <summary>
   ''' Takes no filter, so the rows returned depend only on the procedure; on failure the caller
   ''' gets Nothing.
   ''' </summary>
   Public Function GetPrestamosTrabajadores() As DataTable

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Dim daAdaptador As SqlClient.SqlDataAdapter
      Dim oDs As New DataTable
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_GRL_GetPrestamosTrabajadores_"

         'Se ejecuta la consulta y se llena un DataTable
         daAdaptador = New SqlClient.SqlDataAdapter(objComando)
         daAdaptador.Fill(oDs)

         Return oDs

      Catch ex As Exception
         MessageBox.Show("GetPrestamosTrabajadores : " & ex.Message)
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         oDs.Dispose()
         daAdaptador?.Dispose()
         objConexion?.Dispose()

      End Try

   End Function

   ''' <summary>
   ''' Unlike the other lookups, clavetrab is sent without Trim, so any surrounding spaces reach the
   ''' procedure as given.
   ''' </summary>
   Public Function GetCatalogoPeriodos(ByVal clavetrab As String) As DataTable
      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Dim daAdaptador As SqlClient.SqlDataAdapter
      Dim oDs As New DataTable
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_GRL_GetCatalogoPeriodos_"
         objComando.Parameters.Add("@CLAVE_TRABAJADOR", clavetrab)

         'Se ejecuta la consulta y se llena un DataTable
         daAdaptador = New SqlClient.SqlDataAdapter(objComando)
         daAdaptador.Fill(oDs)

         Return oDs

      Catch ex As Exception
         MessageBox.Show("GetCatalogoPeriodos : " & ex.Message)
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         oDs.Dispose()
         daAdaptador?.Dispose()
         objConexion?.Dispose()

      End Try

   End Function


   ''' <summary>
   ''' Loads the loan named by IDPrestamo, so set that property first; with it unset the procedure
   ''' is asked for ID 0.
   ''' </summary>
   Public Sub LoadPrestamo()
      LoadPrestamo(_id_prestamo)
   End Sub

   ''' <summary>
   ''' Fills the loan fields from the first row of the procedure's result and leaves the payment
   ''' fields and _CveEmpresa as they were.
   ''' </summary>
   Private Sub LoadPrestamo(ByVal ID_Prestamo As Integer)
      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Dim drLector As SqlClient.SqlDataReader
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_GRL_GetPrestamoByID_"
         objComando.Parameters.Add("@ID_PRESTAMO", ID_Prestamo)

         'Se ejecuta la consulta en un DataReader
         drLector = objComando.ExecuteReader()
         ' The result of Read is not checked: when no row comes back, the first column access
         ' below throws, no field changes, and the Catch shows the message and rethrows.
         drLector.Read()

         ' Se Cargan las propiedades del objeto.
         _clave_trabajador = IIf(Not IsDBNull(drLector("CLAVE_TRABAJADOR")), drLector("CLAVE_TRABAJADOR"), "")
         _clave_concepto = IIf(Not IsDBNull(drLector("CLAVE_CONCEPTO")), drLector("CLAVE_CONCEPTO"), "")
         _nombre_concepto = IIf(Not IsDBNull(drLector("nombre_concepto")), drLector("nombre_concepto"), "")
         _fecha = IIf(Not IsDBNull(drLector("fecha")), drLector("fecha"), Date.Now)
         _estado = IIf(Not IsDBNull(drLector("estado")), drLector("estado"), "")
         _importe = IIf(Not IsDBNull(drLector("importe")), drLector("importe"), 0)
         _tipo_interes = IIf(Not IsDBNull(drLector("tipo_interes")), drLector("tipo_interes"), "")
         _interes = IIf(Not IsDBNull(drLector("interes")), drLector("interes"), 0)
         _descuento = IIf(Not IsDBNull(drLector("descuento")), drLector("descuento"), 0)
         _saldo = IIf(Not IsDBNull(drLector("saldo")), drLector("saldo"), 0)
         _numero_cheque = IIf(Not IsDBNull(drLector("numero_cheque")), drLector("numero_cheque"), "")
         _descripcion = IIf(Not IsDBNull(drLector("descripcion")), drLector("descripcion"), "")

         ' This Close handles the normal path; the Close in Finally repeats it for the exception
         ' path, and closing an already closed reader has no effect.
         drLector.Close()


      Catch ex As Exception
         MessageBox.Show("LoadPrestamo : " & ex.Message)
         ' The exception is rethrown after the message, so unlike the list and write methods the
         ' caller sees the failure.
         Throw
      Finally
         ' The reader is closed before its connection, and both are Nothing-guarded because any
         ' step after the constructor may have failed.
         drLector?.Close()
         objConexion?.Close()
         objComando?.Dispose()
         objConexion?.Dispose()
      End Try
   End Sub

   ''' <summary>
   ''' Same pattern as GetPrestamosTrabajadores with no filter; on failure the caller gets Nothing.
   ''' </summary>
   Public Function GetAbonosTrabajadores() As DataTable

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Dim daAdaptador As SqlClient.SqlDataAdapter
      Dim oDs As New DataTable
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_GRL_GetAbonosTrabajadores_"

         'Se ejecuta la consulta y se llena un DataTable
         daAdaptador = New SqlClient.SqlDataAdapter(objComando)
         daAdaptador.Fill(oDs)

         Return oDs

      Catch ex As Exception
         MessageBox.Show("GetAbonosTrabajadores : " & ex.Message)
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         oDs.Dispose()
         daAdaptador?.Dispose()
         objConexion?.Dispose()

      End Try

   End Function

   ''' <summary>
   ''' Loads the payment named by IDAbono, so set that property first; unset, the procedure is asked
   ''' for ID 0.
   ''' </summary>
   Public Sub LoadAbono()
      LoadAbono(_id_abono)
   End Sub

   Private Sub LoadAbono(ByVal ID_Abono As Integer)
      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Dim drLector As SqlClient.SqlDataReader
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_GRL_GetAbonosByID_"
         objComando.Parameters.Add("@ID_ABONO", ID_Abono)

         'Se ejecuta la consulta en un DataReader
         drLector = objComando.ExecuteReader()
         drLector.Read()

         ' Se Cargan las propiedades del objeto.
         _id_prestamo = IIf(Not IsDBNull(drLector("ID_PRESTAMO")), drLector("ID_PRESTAMO"), 0)
         ' _fecha and, two lines below, _descripcion replace whatever LoadPrestamo had put there,
         ' so a loan update sent afterwards carries the payment's date and description.
         _fecha = IIf(Not IsDBNull(drLector("fecha")), drLector("fecha"), Date.Now)
         _clave_periodo = IIf(Not IsDBNull(drLector("CLAVE_PERIODO")), drLector("CLAVE_PERIODO"), "")
         _tipo_nomina = IIf(Not IsDBNull(drLector("tipo_nomina")), drLector("tipo_nomina"), "")
         _abono = IIf(Not IsDBNull(drLector("abono")), drLector("abono"), 0)
         _descripcion = IIf(Not IsDBNull(drLector("descripcion")), drLector("descripcion"), "")
         _tipo_movimiento = IIf(Not IsDBNull(drLector("tipo_movimiento")), drLector("tipo_movimiento"), "")

         drLector.Close()


      Catch ex As Exception
         MessageBox.Show("LoadAbono : " & ex.Message)
         Throw
      Finally
         drLector?.Close()
         objConexion?.Close()
         objComando?.Dispose()
         objConexion?.Dispose()
      End Try
   End Sub

   ''' <summary>
   ''' Declared without a return type and with no Return, so it always yields Nothing. Success is
   ''' seen only as the absence of a message box, and the new loan's ID is not read back into
   ''' IDPrestamo.
   ''' </summary>
   Public Function InsertTrabajadorPrestamo()
      InsertTrabajadorPrestamo(_clave_trabajador, _clave_concepto, _fecha, _estado, _importe, _tipo_interes, _interes, _descuento, _saldo, _numero_cheque, _descripcion, _CveEmpresa)
   End Function

   ''' <summary>
   ''' Sends every loan field except the ID. The procedure assigns the key, and nothing from its
   ''' result is read.
   ''' </summary>
   Private Function InsertTrabajadorPrestamo(ByVal ClaveTrabajador As String,
                                             ByVal ClaveConcepto As String,
                                             ByVal Fecha As Date,
                                             ByVal Estado As String,
                                             ByVal Importe As Double,
                                             ByVal TipoInteres As String,
                                             ByVal Interes As Double,
                                             ByVal Descuento As Double,
                                             ByVal Saldo As Double,
                                             ByVal NumeroCheque As String,
                                             ByVal Descripcion As String,
                                             ByVal CveEmpresa As String
                                             )

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_CAP_InsertTrabajadorPrestamo_"
         objComando.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
         objComando.Parameters.Add("@CLAVE_CONCEPTO", ClaveConcepto)
         objComando.Parameters.Add("@fecha", Fecha)
         objComando.Parameters.Add("@estado", Estado)
         objComando.Parameters.Add("@importe", Importe)
         objComando.Parameters.Add("@tipo_interes", TipoInteres)
         objComando.Parameters.Add("@interes", Interes)
         objComando.Parameters.Add("@descuento", Descuento)
         objComando.Parameters.Add("@saldo", Saldo)
         objComando.Parameters.Add("@numero_cheque", NumeroCheque)
         objComando.Parameters.Add("@descripcion", Descripcion)
         ' Only the company key is trimmed. If CveEmpresa was never set, Trim throws before
         ' ExecuteNonQuery, the message is shown and no row is inserted.
         objComando.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

         'Se ejecuta la consulta
         objComando.ExecuteNonQuery()

      Catch ex As Exception
         MessageBox.Show("InsertTrabajadorPrestamo : " & ex.Message)
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         objConexion?.Dispose()
      End Try

   End Function

   ''' <summary>
   ''' Links the new payment to whatever _id_prestamo holds now, and sends the shared _fecha and
   ''' _descripcion. Like the loan insert, it returns Nothing and does not store the new payment's
   ''' ID.
   ''' </summary>
   Public Function InsertTrabajadorAbono()
      InsertTrabajadorAbono(_id_prestamo, _fecha, _clave_periodo, _tipo_nomina, _abono, _descripcion, _tipo_movimiento)
   End Function

   Private Function InsertTrabajadorAbono(ByVal ID_Prestamo As Integer,
                                             ByVal Fecha As Date,
                                             ByVal ClavePeriodo As String,
                                             ByVal TipoNomina As String,
                                             ByVal Abono As Double,
                                             ByVal Descripcion As String,
                                             ByVal TipoMovimiento As String
                                             )

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_CAP_InsertTrabajadorAbono_"
         ' ID_Prestamo comes from IDPrestamo or from a previous LoadAbono. The payment's own ID is
         ' not sent, because the insert does not take one.
         objComando.Parameters.Add("@ID_PRESTAMO", ID_Prestamo)
         objComando.Parameters.Add("@fecha", Fecha)
         objComando.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
         objComando.Parameters.Add("@tipo_nomina", TipoNomina)
         objComando.Parameters.Add("@abono", Abono)
         objComando.Parameters.Add("@descripcion", Descripcion)
         objComando.Parameters.Add("@tipo_movimiento", TipoMovimiento)

         'Se ejecuta la consulta
         objComando.ExecuteNonQuery()

      Catch ex As Exception
         MessageBox.Show("InsertTrabajadorAbono : " & ex.Message)
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         objConexion?.Dispose()
      End Try

   End Function

   ''' <summary>
   ''' Deletes by the current _id_prestamo, which LoadAbono may have replaced. The result is always
   ''' Nothing, and a failure shows only the message box.
   ''' </summary>
   Public Function DeleteTrabajadorPrestamo()
      DeleteTrabajadorPrestamo(_id_prestamo)
   End Function

   Private Function DeleteTrabajadorPrestamo(ByVal ID_Prestamo As Integer)

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_CAP_DeleteTrabajadorPrestamo_"
         objComando.Parameters.Add("@ID_PRESTAMO", ID_Prestamo)

         'Se ejecuta la consulta
         objComando.ExecuteNonQuery()

      Catch ex As Exception
         MessageBox.Show("DeleteTrabajadorPrestamo : " & ex.Message)
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         objConexion?.Dispose()
      End Try

   End Function

   ''' <summary>
   ''' Deletes by the current _id_abono; as with the other writers, a failure shows a message and
   ''' the caller receives Nothing.
   ''' </summary>
   Public Function DeleteTrabajadorAbono()
      DeleteTrabajadorAbono(_id_abono)
   End Function

   Private Function DeleteTrabajadorAbono(ByVal ID_Abono As Integer)

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_CAP_DeleteTrabajadorAbono_"
         objComando.Parameters.Add("@ID_ABONO", ID_Abono)

         'Se ejecuta la consulta
         objComando.ExecuteNonQuery()

      Catch ex As Exception
         MessageBox.Show("DeleteTrabajadorAbono : " & ex.Message)
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         objConexion?.Dispose()
      End Try

   End Function

   ''' <summary>
   ''' The only writer that reports an outcome: the private overload's Boolean is passed through as
   ''' Object, True or False.
   ''' </summary>
   Public Function UpdateTrabajadorPrestamo()
      Return UpdateTrabajadorPrestamo(_id_prestamo, _clave_trabajador, _clave_concepto, _fecha, _estado, _importe, _tipo_interes, _interes, _descuento, _saldo, _numero_cheque, _descripcion)
   End Function

   ''' <summary>
   ''' Sends the full loan row keyed by ID_Prestamo but no company key, so the company stored with
   ''' the loan cannot change here.
   ''' </summary>
   Private Function UpdateTrabajadorPrestamo(ByVal ID_Prestamo As Integer,
                                             ByVal ClaveTrabajador As String,
                                             ByVal ClaveConcepto As String,
                                             ByVal Fecha As Date,
                                             ByVal Estado As String,
                                             ByVal Importe As Double,
                                             ByVal TipoInteres As String,
                                             ByVal Interes As Double,
                                             ByVal Descuento As Double,
                                             ByVal Saldo As Double,
                                             ByVal NumeroCheque As String,
                                             ByVal Descripcion As String
                                             )

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_CAP_UpdateTrabajadorPrestamo_"
         objComando.Parameters.Add("@ID_PRESTAMO", ID_Prestamo)
         objComando.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
         objComando.Parameters.Add("@CLAVE_CONCEPTO", ClaveConcepto)
         objComando.Parameters.Add("@fecha", Fecha)
         objComando.Parameters.Add("@estado", Estado)
         objComando.Parameters.Add("@importe", Importe)
         objComando.Parameters.Add("@tipo_interes", TipoInteres)
         objComando.Parameters.Add("@interes", Interes)
         objComando.Parameters.Add("@descuento", Descuento)
         objComando.Parameters.Add("@saldo", Saldo)
         objComando.Parameters.Add("@numero_cheque", NumeroCheque)
         objComando.Parameters.Add("@descripcion", Descripcion)

         'Se ejecuta la consulta
         objComando.ExecuteNonQuery()
         ' True means ExecuteNonQuery did not throw. The affected-row count is ignored, so a
         ' missing ID still yields True.
         Return True

      Catch ex As Exception
         MessageBox.Show("UpdateTrabajadorPrestamo : " & ex.Message)
         ' False is returned after the message box, so callers can branch on the outcome without
         ' catching anything.
         Return False
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         objConexion?.Dispose()
      End Try

   End Function

   ''' <summary>
   ''' Returns Nothing like the other writers. Because it sends _id_prestamo, changing IDPrestamo
   ''' before the call moves the payment to that loan.
   ''' </summary>
   Public Function UpdateTrabajadorAbono()
      UpdateTrabajadorAbono(_id_abono, _id_prestamo, _fecha, _clave_periodo, _tipo_nomina, _abono, _descripcion, _tipo_movimiento)
   End Function

   Private Function UpdateTrabajadorAbono(ByVal ID_Abono As Integer,
                                          ByVal ID_Prestamo As Integer,
                                          ByVal Fecha As Date,
                                          ByVal ClavePeriodo As String,
                                          ByVal TipoNomina As String,
                                          ByVal Abono As Double,
                                          ByVal Descripcion As String,
                                          ByVal TipoMovimiento As String
                                          )

      Dim objConexion As SqlClient.SqlConnection
      Dim objComando As SqlClient.SqlCommand
      Try

         objConexion = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
         objConexion.Open()

         ' se Define el SqlCommand.
         objComando = New SqlClient.SqlCommand

         ' Se especifican propiedades para ejecutar un SP.
         objComando.Connection = objConexion
         objComando.CommandTimeout = 30000
         objComando.CommandType = CommandType.StoredProcedure
         objComando.CommandText = "sp_CAP_UpdateTrabajadorAbono_"
         ' ID_Abono selects the row to change, and every other value, including the parent loan
         ' ID, replaces the stored one.
         objComando.Parameters.Add("@ID_ABONO", ID_Abono)
         objComando.Parameters.Add("@ID_PRESTAMO", ID_Prestamo)
         objComando.Parameters.Add("@fecha", Fecha)
         objComando.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
         objComando.Parameters.Add("@tipo_nomina", TipoNomina)
         objComando.Parameters.Add("@abono", Abono)
         objComando.Parameters.Add("@descripcion", Descripcion)
         objComando.Parameters.Add("@tipo_movimiento", TipoMovimiento)

         'Se ejecuta la consulta
         objComando.ExecuteNonQuery()

      Catch ex As Exception
         MessageBox.Show("UpdateTrabajadorAbono : " & ex.Message)
      Finally
         objConexion?.Close()
         objComando?.Dispose()
         objConexion?.Dispose()
      End Try

   End Function

#Region " Properties "

   ''' <summary>
   ''' Setting this chooses the loan that LoadPrestamo, UpdateTrabajadorPrestamo and
   ''' DeleteTrabajadorPrestamo act on, and the parent loan for payment inserts and updates.
   ''' </summary>
   Public Property IDPrestamo() As Integer
      Get
         Return _id_prestamo
      End Get
      Set(ByVal Value As Integer)
         _id_prestamo = Value
      End Set
   End Property

   ''' <summary>
   ''' Needed before InsertTrabajadorPrestamo, which trims it; nothing here loads it from the
   ''' database.
   ''' </summary>
   Public Property CveEmpresa() As String
      Get
         Return _CveEmpresa
      End Get
      Set(ByVal Value As String)
         _CveEmpresa = Value
      End Set
   End Property


   Public Property ClaveTrabajador() As String
      Get
         Return _clave_trabajador
      End Get
      Set(ByVal Value As String)
         _clave_trabajador = Value
      End Set
   End Property

   Public Property ClaveConcepto() As String
      Get
         Return _clave_concepto
      End Get
      Set(ByVal Value As String)
         _clave_concepto = Value
      End Set
   End Property

   Public Property NombreConcepto() As String
      Get
         Return _nombre_concepto
      End Get
      Set(ByVal Value As String)
         _nombre_concepto = Value
      End Set
   End Property

   ''' <summary>
   ''' One date backs both the loan and the payment, so setting it before either insert or update
   ''' affects whichever is saved next.
   ''' </summary>
   Public Property Fecha() As Date
      Get
         Return _fecha
      End Get
      Set(ByVal Value As Date)
         _fecha = Value
      End Set
   End Property

   Public Property Estado() As String
      Get
         Return _estado
      End Get
      Set(ByVal Value As String)
         _estado = Value
      End Set
   End Property

   Public Property Importe() As Double
      Get
         Return _importe
      End Get
      Set(ByVal Value As Double)
         _importe = Value
      End Set
   End Property

   Public Property TipoInteres() As String
      Get
         Return _tipo_interes
      End Get
      Set(ByVal Value As String)
         _tipo_interes = Value
      End Set
   End Property

   Public Property Interes() As Double
      Get
         Return _interes
      End Get
      Set(ByVal Value As Double)
         _interes = Value
      End Set
   End Property

   Public Property Descuento() As Double
      Get
         Return _descuento
      End Get
      Set(ByVal Value As Double)
         _descuento = Value
      End Set
   End Property

   Public Property Saldo() As Double
      Get
         Return _saldo
      End Get
      Set(ByVal Value As Double)
         _saldo = Value
      End Set
   End Property

   Public Property NumeroCheque() As String
      Get
         Return _numero_cheque
      End Get
      Set(ByVal Value As String)
         _numero_cheque = Value
      End Set
   End Property

   ''' <summary>
   ''' Shared between loan and payment like Fecha.
   ''' </summary>
   Public Property Descripcion() As String
      Get
         Return _descripcion
      End Get
      Set(ByVal Value As String)
         _descripcion = Value
      End Set
   End Property

   ''' <summary>
   ''' Setting this chooses the payment that LoadAbono, UpdateTrabajadorAbono and
   ''' DeleteTrabajadorAbono act on.
   ''' </summary>
   Public Property IDAbono() As Integer
      Get
         Return _id_abono
      End Get
      Set(ByVal Value As Integer)
         _id_abono = Value
      End Set
   End Property

   Public Property ClavePeriodo() As String
      Get
         Return _clave_periodo
      End Get
      Set(ByVal Value As String)
         _clave_periodo = Value
      End Set
   End Property

   Public Property TipoNomina() As String
      Get
         Return _tipo_nomina
      End Get
      Set(ByVal Value As String)
         _tipo_nomina = Value
      End Set
   End Property

   ''' <summary>
   ''' Sent as a Double by the payment insert and update; LoadAbono sets it to 0 when the column is
   ''' null.
   ''' </summary>
   Public Property Abono() As Double
      Get
         Return _abono
      End Get
      Set(ByVal Value As Double)
         _abono = Value
      End Set
   End Property

   Public Property TipoMovimiento() As String
      Get
         Return _tipo_movimiento
      End Get
      Set(ByVal Value As String)
         _tipo_movimiento = Value
      End Set
   End Property

#End Region

End Class
End Namespace
