' Wraps stored procedures for monthly per-worker accumulations and for the catalogs of groups,
' department categories, companies, banks and employer registrations. Each method opens its own
' SqlConnection from gCONFIG.CONN_STRING_SIST, builds one stored-procedure command, runs it and
' releases everything in Finally, so no connection or transaction is shared between calls. The
' Shared Get methods take keys as arguments and return a DataTable. The instance Actualiza methods
' read the class's underscore fields, so those fields must be filled before the call. Errors are
' never rethrown: each Catch shows a MessageBox and the method falls through to its default return
' value.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

#Region "Conceptos Gravables"
  ''' <summary>
  ''' Sends one year of twelve monthly amounts for a worker, concept and company to the insert
  ''' procedure. It is declared without a return type, so it returns Nothing on success and on
  ''' failure alike. A caller learns of an error only through the message box.
  ''' </summary>
  Function InsertAcumuladoMensualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, ByVal ENERO As Double, ByVal FEBRERO As Double, ByVal MARZO As Double, ByVal ABRIL As Double, ByVal MAYO As Double, ByVal JUNIO As Double, ByVal JULIO As Double, ByVal AGOSTO As Double, ByVal SEPTIEMBRE As Double, ByVal OCTUBRE As Double, ByVal NOVIEMBRE As Double, ByVal DICIEMBRE As Double, ByVal CveEmpresa As String)
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      ' CommandTimeout is in seconds, so 30000 lets a call run about 8.3 hours (30000 / 3600)
      ' before ADO.NET cancels it. The same value is used by every method here.
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAP_InsertAcumuladoMensualTrabajadorEmpresa_"
      ' Parameters.Add(name, value) takes the SQL type from the value's .NET type. The String keys
      ' go as NVarChar and the Double months go as Float.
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
      ' Only the company key is trimmed. Year, worker and concept keys are sent exactly as passed.
      ' A Nothing CveEmpresa makes Trim throw before the command runs, which ends in the Catch.
      cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
      ' No rows are read back, so ExecuteNonQuery is enough; its affected-row count is discarded.
      cmd.ExecuteNonQuery()
    Catch ex As Exception
      ' The dialog prefix reads UpdateAcumuladoMensualTrabajador, so an insert failure appears to
      ' the user under that name.
      MessageBox.Show("UpdateAcumuladoMensualTrabajador : " & ex.Message)
    Finally
      ' Finally runs after success and after a caught error. It closes the connection and disposes
      ' the command if the command was created.
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      cn.Dispose()
    End Try
  End Function
  ''' <summary>
  ''' Asks the delete procedure to remove the accumulation identified by year, worker, concept and
  ''' company. Like the insert, it returns Nothing and reports errors only in a dialog.
  ''' </summary>
  Function DeleteAcumuladoMensualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, ByVal CveEmpresa As String)
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      ' The key parameters match the insert's first three plus @CVEEMPRESA. The same four values
      ' identify the data that the insert wrote.
      cmd.CommandText = "sp_CAP_DeleteAcumuladoMensualTrabajadorEmpresa_"
      cmd.Parameters.Add("@ANIO", ANIO)
      cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
      cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
      cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
      cmd.ExecuteNonQuery()
    Catch ex As Exception
      MessageBox.Show("DeleteAcumuladoMensualTrabajador : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      cn.Dispose()
    End Try
  End Function
#End Region

#Region "Grupos"
  ''' <summary>
  ''' Shared group lookup that returns whatever rows the procedure selects. On any error the dialog
  ''' is shown and the function returns Nothing, so callers must test for Nothing before reading
  ''' rows.
  ''' </summary>
  Shared Function GetCatGrupos(ByVal Clave As String) As DataTable
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_GetGrupos_"
      ' Clave is sent untrimmed, unlike the company and category lookups, so any padding reaches
      ' the procedure as is.
      cmd.Parameters.Add("@CLAVE_GRUPO", Clave)
      da = New SqlDataAdapter(cmd)
      ' Fill uses the connection that is already open and leaves it open; the Finally block is
      ' what closes it.
      da.Fill(dt)
      ' The reference is taken before Finally runs, so the caller receives this dt object.
      Return dt
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.GetCatGrupos : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Saves a group from the instance fields _CveGrupo, _Descripcion and _Usuario. All three are
  ''' trimmed, so a field left as Nothing throws and only the dialog reports it. Returns 0 on
  ''' success, and also 0 after a caught error, because the Catch does not return and 0 is the
  ''' Integer default.
  ''' </summary>
  Function ActualizaGrupos() As Integer
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_ActualizaGrupos_"
      cmd.Parameters.Add("@CLAVE_GRUPO", _CveGrupo.Trim)
      cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
      cmd.Parameters.Add("@USUARIO", _Usuario.Trim)
      da = New SqlDataAdapter(cmd)
      ' Fill is what executes the save procedure. Any rows the procedure returns land in dt and
      ' are not used.
      da.Fill(dt)
      Return 0
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.ActualizaGrupos : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function
#End Region

#Region "Categoria de Deptos"
  Shared Function GetCatCategoriaDepto(ByVal Clave As String, ByVal opcion As Integer) As DataTable
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_GetCategoriaDepto_"
      cmd.Parameters.Add("@CLAVE_CATDEPTO", Clave.Trim)
      cmd.Parameters.Add("@OPCION", opcion)
      da = New SqlDataAdapter(cmd)
      da.Fill(dt)
      Return dt
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.GetCatCategoriaDepto : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Saves a department category from instance fields. It follows the same return rule as
  ''' ActualizaGrupos: 0 on success and 0 after a caught error.
  ''' </summary>
  Function ActualizaCategoriaDepto() As Integer
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_ActualizaCategoriaDepto_"
      ' The category key is read from _CveGrupo, the field ActualizaGrupos also sends. Callers
      ' must put the category key in _CveGrupo before calling.
      cmd.Parameters.Add("@CLAVE_CATDEPTO", _CveGrupo.Trim)
      cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
      da = New SqlDataAdapter(cmd)
      da.Fill(dt)
      Return 0
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.ActualizaCategoriaDepto : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function
#End Region

#Region "Empresas"
  ''' <summary>
  ''' Shared company lookup by trimmed key. Returns the procedure's rows, or Nothing after a caught
  ''' error.
  ''' </summary>
  Shared Function GetCatEmpresas(ByVal Clave As String) As DataTable
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_GetEmpresas_"
      cmd.Parameters.Add("@CLAVE_COMPANIA", Clave.Trim)
      da = New SqlDataAdapter(cmd)
      da.Fill(dt)
      Return dt
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.GetCatEmpresas : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function

  Shared Function GetCatEmpresasByGrupo(ByVal Clave As String, ByVal Grupo As String) As DataTable
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_GetEmpresasByGrupo_"
      cmd.Parameters.Add("@CLAVE_COMPANIA", Clave.Trim)
      cmd.Parameters.Add("@CLAVE_GRUPO", Grupo.Trim)
      cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
      da = New SqlDataAdapter(cmd)
      da.Fill(dt)
      Return dt
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.GetCatEmpresasByGrupo : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Saves a full company record from sixty-nine instance fields. Every string field goes through
  ''' Trim, so each must be non-Nothing or the call ends in the Catch. Same return rule as the other
  ''' Actualiza methods.
  ''' </summary>
  Function ActualizaEmpresas() As Integer
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_ActualizaEmpresas_"
      ' Names must match the procedure's declared parameters. The order of these lines does not
      ' matter, because SqlClient binds stored-procedure parameters by name.
      cmd.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
      cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
      cmd.Parameters.Add("@RFC", _Rfc.Trim)
      cmd.Parameters.Add("@CALLE", _Calle.Trim)
      cmd.Parameters.Add("@COLONIA", _Colonia.Trim)
      cmd.Parameters.Add("@POBLACION", _Poblacion.Trim)
      cmd.Parameters.Add("@MUNICIPIO", _Municipio.Trim)
      cmd.Parameters.Add("@ESTADO", _Estado.Trim)
      cmd.Parameters.Add("@CP", _Cp.Trim)
      cmd.Parameters.Add("@TELEFONO1", _Telefono1.Trim)
      cmd.Parameters.Add("@TELEFONO2", _Telefono2.Trim)
      cmd.Parameters.Add("@TELEFONO3", _Telefono3.Trim)
      cmd.Parameters.Add("@REPRESENTANTE", _Representante.Trim)
      cmd.Parameters.Add("@OCUPACION", _Ocupacion.Trim)
      cmd.Parameters.Add("@REGFONACOT", _RegFonacot.Trim)
      cmd.Parameters.Add("@REGINFONAVIT", _RegInfonavit.Trim)
      cmd.Parameters.Add("@REGSIEM", _RegSiem.Trim)
      cmd.Parameters.Add("@REGESTATAL", _RegEstatal.Trim)
      cmd.Parameters.Add("@CVEPERFIL", _CvePerfil.Trim)
      cmd.Parameters.Add("@USUARIO", _Usuario.Trim)
      ' _CveBanco, _CveBancoBanco, _CveOficinaGestora, the bank contract, client and account
      ' numbers, _CveProdVales, _CveProdNomina and _SucursalKit are also read by ActualizaBancos
      ' on the same instance.
      cmd.Parameters.Add("@CVEBANCO", _CveBanco.Trim)
      cmd.Parameters.Add("@CLAVE_GRUPO", _CveGrupo.Trim)
      cmd.Parameters.Add("@CVEBANCOBANCO", _CveBancoBanco.Trim)
      cmd.Parameters.Add("@CVESUCURSAL", _CveSucursal.Trim)
      cmd.Parameters.Add("@CVEOFICINAGESTORA", _CveOficinaGestora.Trim)
      cmd.Parameters.Add("@CVEPRODVALES", _CveProdVales.Trim)
      cmd.Parameters.Add("@SUCURSALKIT", _SucursalKit.Trim)
      cmd.Parameters.Add("@NUMCONTRATOBANCO", _NumContratoBanco.Trim)
      cmd.Parameters.Add("@NUMCLIENTEBANCO", _NumClienteBanco.Trim)
      cmd.Parameters.Add("@NUMCUENTABANCO", _NumCuentaBanco.Trim)
      cmd.Parameters.Add("@CVEPRODNOMINA", _CveProdNomina.Trim)
      cmd.Parameters.Add("@DARPREFERENCIA", _DarPreferencia.Trim)
      cmd.Parameters.Add("@CTACONCENTRADORA", _CtaConcentradora.Trim)
      cmd.Parameters.Add("@CTAIVA", _CtaIva.Trim)
      ' Unlike the string fields around it, _Iva is passed without Trim. So are the AplicaCC
      ' through DomCC flags, the hours, _ClaveAutomatica, _NumDigitos and _ComMan, so their SQL
      ' types follow their declared .NET types.
      cmd.Parameters.Add("@IVA", _Iva)
      cmd.Parameters.Add("@CVEBANCOFA", _CveBancoFA.Trim)
      cmd.Parameters.Add("@CONTRATOFA", _ContratoFA.Trim)
      cmd.Parameters.Add("@SUBCONTRATOFA", _SubContratoFA.Trim)
      cmd.Parameters.Add("@NOMBRECORTO", _NombreCorto.Trim)
      cmd.Parameters.Add("@PREFIJO", _Prefijo.Trim)
      cmd.Parameters.Add("@REPLICACAT", _ReplicaCat.Trim)
      cmd.Parameters.Add("@AplicaCC", _AplicaCC)
      cmd.Parameters.Add("@AplicaDiaSig", _AplicaDiaSig)
      cmd.Parameters.Add("@AplicaFinSem", _AplicaFinSem)
      cmd.Parameters.Add("@LunCC", _LunCC)
      cmd.Parameters.Add("@MarCC", _MarCC)
      cmd.Parameters.Add("@MieCC", _MieCC)
      cmd.Parameters.Add("@JueCC", _JueCC)
      cmd.Parameters.Add("@VieCC", _VieCC)
      cmd.Parameters.Add("@SabCC", _SabCC)
      cmd.Parameters.Add("@DomCC", _DomCC)
      cmd.Parameters.Add("@HoraInicio", _HoraInicio)
      cmd.Parameters.Add("@HoraFinal", _HoraFinal)
      cmd.Parameters.Add("@CveAuto", _ClaveAutomatica)
      cmd.Parameters.Add("@Actividad", _Actividad.Trim)
      cmd.Parameters.Add("@OrigenRecurso", _OrigenRecurso.Trim)
      cmd.Parameters.Add("@RegimenFiscal", _RegimenFiscal.Trim)
      cmd.Parameters.Add("@AplicaCRP", _Aplica_CRP.Trim)
      cmd.Parameters.Add("@AplicaPSF", _Aplica_PsFiscal.Trim)
      cmd.Parameters.Add("@AplicaUMA", _Aplica_Uma.Trim)
      cmd.Parameters.Add("@Segmento", _Segmento.Trim)
      cmd.Parameters.Add("@Aplica_Empleados", _Aplica_Empleados.Trim)
      cmd.Parameters.Add("@AplicaDevISR", _AplicaDevISR.Trim)
      cmd.Parameters.Add("@NumDigitos", _NumDigitos)
      cmd.Parameters.Add("@Asigna", _RespetaAsig.Trim)
      cmd.Parameters.Add("@Ceros", _CerosIzq.Trim)
      cmd.Parameters.Add("@ComMan", _ComMan)
      cmd.Parameters.Add("@BloqBaja", _BloqBaja.Trim)
      cmd.Parameters.Add("@AplicaCobroSUBS", _AplicaCobroSUBS.Trim)
      ' The save runs through Fill like the other Actualiza methods. The returned rows are
      ' discarded.
      da = New SqlDataAdapter(cmd)
      da.Fill(dt)
      Return 0
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.ActualizaEmpresas : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function
#End Region

#Region "Bancos"
  Shared Function GetCatBancos(ByVal Clave As String) As DataTable
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_GetBancos_"
      cmd.Parameters.Add("@CLAVE", Clave)
      da = New SqlDataAdapter(cmd)
      da.Fill(dt)
      Return dt
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.GetCatBancos : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Takes no arguments, so the procedure receives no filter. The table holds whatever list it
  ''' returns, or Nothing after an error.
  ''' </summary>
  Shared Function GetReferenciaBancosSAT() As DataTable
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_GetBancosSAT_"
      da = New SqlDataAdapter(cmd)
      da.Fill(dt)
      Return dt
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.GetReferenciaBancosSAT : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Saves a bank from instance fields. Several of them are the same fields ActualizaEmpresas
  ''' sends, so values left from a company edit on this instance are sent here unless reassigned.
  ''' Same return rule: 0 on success and after a caught error.
  ''' </summary>
  Function ActualizaBancos() As Integer
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_ActualizaBancos_"
      ' The bank's own key comes from _CveBanco, while @CVEBANCO below takes _CveBancoBanco.
      cmd.Parameters.Add("@CLAVE", _CveBanco.Trim)
      cmd.Parameters.Add("@NOMBRE", _NombreBanco.Trim)
      cmd.Parameters.Add("@CVEBANCO", _CveBancoBanco.Trim)
      ' The branch comes from _CveSucursalBanco, not the _CveSucursal field that ActualizaEmpresas
      ' sends.
      cmd.Parameters.Add("@CVESUCURSAL", _CveSucursalBanco.Trim)
      cmd.Parameters.Add("@CVEGESTORA", _CveOficinaGestora.Trim)
      cmd.Parameters.Add("@NUMCONTRATO", _NumContratoBanco.Trim)
      cmd.Parameters.Add("@NUMCLIENTE", _NumClienteBanco.Trim)
      ' @CTACARGO takes _NumCuentaBanco, the field ActualizaEmpresas sends as @NUMCUENTABANCO.
      cmd.Parameters.Add("@CTACARGO", _NumCuentaBanco.Trim)
      cmd.Parameters.Add("@CVEPRODVALES", _CveProdVales.Trim)
      cmd.Parameters.Add("@CVEPRODNOMINA", _CveProdNomina.Trim)
      cmd.Parameters.Add("@SUCURSALKIT", _SucursalKit.Trim)
      ' _ReferenciaSAT is trimmed like the other fields, so it must be set, even to an empty
      ' string, before the call.
      cmd.Parameters.Add("@CVESAT", _ReferenciaSAT.Trim)
      da = New SqlDataAdapter(cmd)
      da.Fill(dt)
      Return 0
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.ActualizaBancos : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function
#End Region

#Region "Registro Patronal"
  ''' <summary>
  ''' Shared employer-registration lookup with Clave sent untrimmed. Returns Nothing after a caught
  ''' error.
  ''' </summary>
  Shared Function GetCatRegPatronal(ByVal Clave As String) As DataTable
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_GetRegPatronal_"
      cmd.Parameters.Add("@CLAVE_REGPAT", Clave)
      da = New SqlDataAdapter(cmd)
      da.Fill(dt)
      Return dt
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.GetCatRegPatronal : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Saves an employer registration. It reuses the description, activity, address, phone,
  ''' representative and occupation fields that ActualizaEmpresas also sends, so both methods read
  ''' the same instance state. Same return rule as the other Actualiza methods.
  ''' </summary>
  Function ActualizaRegPatronal() As Integer
    Dim cn As SqlConnection
    Dim cmd As SqlCommand
    Dim da As SqlDataAdapter
    Dim dt As DataTable = New DataTable
    Try
      cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
      cn.Open()
      cmd = New SqlCommand
      cmd.Connection = cn
      cmd.CommandTimeout = 30000
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = "sp_CAT_ActualizaRegPatronal_"
      ' The registration key has its own field, _CveRegPatronal, unlike categories, which borrow
      ' _CveGrupo.
      cmd.Parameters.Add("@CLAVE_REGPAT", _CveRegPatronal.Trim)
      cmd.Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
      cmd.Parameters.Add("@ACTIVIDAD", _Actividad.Trim)
      cmd.Parameters.Add("@CALLE", _Calle.Trim)
      cmd.Parameters.Add("@COLONIA", _Colonia.Trim)
      cmd.Parameters.Add("@POBLACION", _Poblacion.Trim)
      cmd.Parameters.Add("@MUNICIPIO", _Municipio.Trim)
      cmd.Parameters.Add("@ESTADO", _Estado.Trim)
      cmd.Parameters.Add("@CP", _Cp.Trim)
      cmd.Parameters.Add("@TELEFONO1", _Telefono1.Trim)
      cmd.Parameters.Add("@TELEFONO2", _Telefono2.Trim)
      cmd.Parameters.Add("@TELEFONO3", _Telefono3.Trim)
      cmd.Parameters.Add("@REPRESENTANTE", _Representante.Trim)
      cmd.Parameters.Add("@OCUPACION", _Ocupacion.Trim)
      cmd.Parameters.Add("@GUIA", _Guia.Trim)
      cmd.Parameters.Add("@ZONA", _Zona.Trim)
      cmd.Parameters.Add("@CLASE", _Clase.Trim)
      cmd.Parameters.Add("@RIESGO", _Riesgo.Trim)
      ' _Usuario is the same field ActualizaGrupos and ActualizaEmpresas send. One assignment
      ' serves every save made through this instance.
      cmd.Parameters.Add("@USUARIO", _Usuario.Trim)
      da = New SqlDataAdapter(cmd)
      ' Fill executes the save; dt only receives any rows the procedure returns and is then
      ' discarded.
      da.Fill(dt)
      Return 0
    Catch ex As Exception
      MessageBox.Show("CLS_GENERAL.ActualizaRegPatronal : " & ex.Message)
    Finally
      cn.Close()
      If cmd IsNot Nothing Then cmd.Dispose()
      dt.Dispose()
      If da IsNot Nothing Then da.Dispose()
      cn.Dispose()
    End Try
  End Function
#End Region

End Class
End Namespace
