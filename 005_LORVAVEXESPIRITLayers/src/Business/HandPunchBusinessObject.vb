' Reads the punch file written by a hand-punch download utility, turns each valid line into a
' check-in or check-out for the worker's company, and then archives the file.
' GetTransaccionesFromHandPunch checks for the utility and its settings file, processes whatever
' output file is already on disk, and then starts the utility. GetAndProccessTransactionsBatch
' runs only the processing step and echoes progress to the console. Processing loads the file into
' a DataTable, walks its rows in date and time order, and hands each row to
' InsertRowTransactionEx, whose result codes feed the summary counters. The reloj and company
' objects are created once per file and shared by the per-row calls.
Imports LORVAVEX.ESPIRIT.Layers.Utilities.CDataConverter
Imports LORVAVEX.ESPIRIT.Layers.Utilities
Imports LORVAVEX.ESPIRIT.Layers.Data
Imports LORVAVEX.ESPIRIT.Layers.Entities

Namespace Business
Public Class HandPunchBusinessObject

    Dim _HandPunchDAO As HandPunchDataObject

    ''' <summary>
    ''' GetAndProccessTransactions sets _RelojBAL, _HandCompanyBAL and _HandCompanyList before its
    ''' row loop. InsertRowTransactionEx reads _RelojBAL and _HandCompanyList, so it must not run
    ''' before that setup.
    ''' </summary>
    Dim _RelojBAL As CLS_RelojBusinessObject
    Dim _HandCompanyBAL As HandCompanyBusinessObject
    Dim _HandCompanyInfo As HandCompanyEntityObject
    Dim _HandCompanyList As List(Of HandCompanyEntityObject)

    ''' <summary>
    ''' Passed unchanged to both GetNextCheckInCheckOut variants for every punch.
    ''' </summary>
    Const MAX_HOURStoCHECKin As Integer = 12

#Region "Public Methods"

    Public Function GetTransaccionesFromHandPunch(ByVal ConfiguracionInfo As ConfiguracionEntityObject) As Boolean
        ' Stored on the configuration before validation, so StartAndValidateHandPunchApplication
        ' and GetTransactionFromReaders build the settings-file path from the same name.
        Dim ConfigurationFileName As String = "downloads.ini"

        Try

            ConfiguracionInfo.ConfigurationFile = ConfigurationFileName

            MyErrorLogger.WriteToEventLog("Iniciando procesamiento de Transacciones.", "Espirit", EventLogEntryType.Information)

            'Inicializar aplicacion
            StartAndValidateHandPunchApplication(ConfiguracionInfo)

            'GetList
            If Not GetAndProccessTransactions(ConfiguracionInfo) Then
                ' A processing failure returns here, so the download utility is not started on
                ' this call.
                Return False
            End If

            'Descargar tarjetas
            GetTransactionFromReaders(ConfiguracionInfo)

            ' GetTransactionFromReaders starts the utility without waiting for it, so reaching
            ' this point means the start was issued, not that new punches have arrived.
            MyErrorLogger.WriteToEventLog("Descarga de transacciones correctamente.", "Espirit", EventLogEntryType.Information)
            Return True

        Catch ex As Exception
            MyErrorLogger.WriteToEventLog(String.Format("[GetTransaccionesFromHandPunch]: {0}", ex.Message), "Espirit", EventLogEntryType.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Processing only: there are no file checks and no download. OutputType 1 makes the worker
    ''' print each record number and the final summary to the console.
    ''' </summary>
    Public Function GetAndProccessTransactionsBatch(ByVal ConfiguracionInfo As ConfiguracionEntityObject) As Boolean
        Try

            MyErrorLogger.WriteToEventLog("Iniciando procesamiento de Transacciones [Batch].", "Espirit", EventLogEntryType.Information)

            'GetList
            If Not GetAndProccessTransactions(ConfiguracionInfo, 1) Then
                Return False
            End If

            MyErrorLogger.WriteToEventLog("Descarga de transacciones correctamente [Batch].", "Espirit", EventLogEntryType.Information)
            Return True

        Catch ex As Exception
            MyErrorLogger.WriteToEventLog(String.Format("[GetTransaccionesFromHandPunch]: {0}", ex.Message), "Espirit", EventLogEntryType.Error)
            Return False
        End Try
    End Function

#End Region

#Region "Private Methods"

    Private Function StartAndValidateHandPunchApplication(ByVal ConfiguracionInfo As ConfiguracionEntityObject) As Boolean
        ' The download utility and the file it is given must be there; a missing one is logged
        ' and the punches already downloaded are still processed.
        For Each FileName As String In {IO.Path.Combine(ConfiguracionInfo.ClockStationPath, ConfiguracionInfo.ClockStationApp), IO.Path.Combine(ConfiguracionInfo.ConfigurarionPath, ConfiguracionInfo.ConfigurationFile)}
            ' The utility executable is checked first, then the settings file; the first missing
            ' path ends the loop with False.
            If Not IO.File.Exists(FileName) Then
                MyErrorLogger.WriteToEventLog(String.Format("No existe [{0}].", FileName), "Espirit", EventLogEntryType.Warning)
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns True both after a full pass and when the output file is absent, and returns False
    ''' only when an exception escapes, such as a failed move. OutputType 0 only logs; 1 also writes
    ''' to the console.
    ''' </summary>
    Private Function GetAndProccessTransactions(ByVal ConfiguracionInfo As ConfiguracionEntityObject, Optional ByVal OutputType As Int32 = 0) As Boolean
        Dim InsertRowResult As Integer

        'Coontadores 
        Dim CounterAll As Integer = 0
        Dim CounterIns As Integer = 0
        Dim CounterDup As Integer = 0
        Dim CounterErr As Integer = 0

        Try

            'Cargar Archivo de Transacciones
            Dim TransaccionesFileName As String = IO.Path.Combine(ConfiguracionInfo.ClockStationOutputPath, ConfiguracionInfo.ClockStationOutputFile)
            Dim TransaccionesCopyFileName As String
            Dim OuputMessage As String



            MyErrorLogger.WriteToEventLog(String.Format("Procesando archivo de transacciones [{0}]", ConfiguracionInfo.ClockStationOutputFile), "Espirit", EventLogEntryType.Information)
            If IO.File.Exists(TransaccionesFileName) Then

                ' Each row carries its source line number as ID. A Nothing result from a read
                ' failure skips the loop below, but the file is still archived.
                Dim TransaccionesDelHandPunchDT As DataTable = ReadAndSortTransactionsFile(TransaccionesFileName)
                _RelojBAL = New CLS_RelojBusinessObject
                _HandCompanyBAL = New HandCompanyBusinessObject
                ' The company list is fetched once per file and reused to classify every worker
                ' key in it.
                _HandCompanyList = _HandCompanyBAL.GetHandCompanyList

                If Not TransaccionesDelHandPunchDT Is Nothing Then
                    If TransaccionesDelHandPunchDT.Rows.Count > 0 Then


                        ' IDs start at 1, so the filter keeps every row. The sort applies punches
                        ' oldest first because FECHA and hora are fixed-width digit strings that
                        ' compare correctly as text.
                        Dim dtRowsOrdered = TransaccionesDelHandPunchDT.Select("ID>0", "[FECHA] asc, [hora] asc")
                        For Each row As DataRow In dtRowsOrdered
                            CounterAll += 1
                            If OutputType = 1 Then
                                Console.WriteLine(String.Format("Procesando registro: [{0}]", CounterAll))
                            End If

                            'Insertar Transaccion
                            InsertRowResult = InsertRowTransactionEx(row, ConfiguracionInfo)
                            ' 1 counts as inserted, 3 as duplicate and 9 as error. A 0, returned
                            ' for a tipo other than * or #, is counted only in CounterAll.
                            Select Case InsertRowResult
                                Case 1
                                    CounterIns += 1
                                Case 3
                                    CounterDup += 1
                                Case 9
                                    CounterErr += 1
                            End Select
                        Next

                    End If
                End If

                ' Archived files go into a datos subfolder of the output path, which is created on
                ' first use.
                If Not IO.Directory.Exists(String.Format("{0}\{1}", ConfiguracionInfo.ClockStationOutputPath, "datos\")) Then
                    IO.Directory.CreateDirectory(String.Format("{0}\{1}", ConfiguracionInfo.ClockStationOutputPath, "datos\"))
                End If

                'Guardar Archivo a DataConfiguration
                TransaccionesCopyFileName = IO.Path.Combine(String.Format("{0}\{1}", ConfiguracionInfo.ClockStationOutputPath, "datos\"), String.Format("_{1}_{0}", ConfiguracionInfo.ClockStationOutputFile, Date.Now.ToString("yyyyMMddHHmm")))
                ' The file is renamed to an underscore, a yyyyMMddHHmm stamp, another underscore
                ' and the original name, inside datos. Moving it away means the next run takes the
                ' missing-file branch instead of reprocessing the same punches.
                IO.File.Move(TransaccionesFileName, TransaccionesCopyFileName)

                OuputMessage = String.Format("Proceso ejecutando correctamente [{1}]. {0}", vbLf, TransaccionesCopyFileName)
                OuputMessage &= String.Format("Regisstros procesados: {0}{1}", CounterAll, vbLf)
                OuputMessage &= String.Format("Regisstros insertados:  {0}{1}", CounterIns, vbLf)
                OuputMessage &= String.Format("Regisstros duplicados:  {0}{1}", CounterDup, vbLf)
                OuputMessage &= String.Format("Regisstros con error:  {0}{1}", CounterErr, vbLf)
                MyErrorLogger.WriteToEventLog(OuputMessage, "Espirit", EventLogEntryType.Information)

                If OutputType = 1 Then
                    Console.WriteLine(OuputMessage)
                End If
            Else
                'No existe el archivo????
                MyErrorLogger.WriteToEventLog(String.Format("Archivo de transacciones [{0}] no existe.", TransaccionesFileName), "Espirit", EventLogEntryType.Warning)
            End If

            Return True

        Catch ex As Exception
            MyErrorLogger.WriteToEventLog(String.Format("[GetAndProccessTransactions]: {0}", ex.Message), "Espirit", EventLogEntryType.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns 1 when a check-in or check-out was built and executed, 3 when the reloj object
    ''' returned Nothing, 9 on any exception, and 0 for rows whose tipo is neither * nor #.
    ''' </summary>
    Private Function InsertRowTransactionEx(ByVal row As DataRow, ByVal ConfiguracionInfo As ConfiguracionEntityObject) As Integer
        Try
            Dim ClaveTrabajador As String = row("CLAVE_TRABAJADOR")
            Dim ClaveDevice As String = row("CLAVE_RELOJ")
            ' FECHA is cut by position into year (4 digits), month and day, and hora into hour,
            ' minute and second. These are rebuilt as yyyy-MM-dd HH:mm:ss for Date.Parse, so a
            ' short or malformed field throws and the row returns 9.
            Dim ClockDateTime As Date = Date.Parse(String.Format("{0}-{1}-{2} {3}:{4}:{5}", row("FECHA").Substring(0, 4), row("FECHA").Substring(4, 2), row("FECHA").Substring(6, 2), row("hora").Substring(0, 2), row("hora").Substring(2, 2), row("hora").Substring(4, 2)))
            Dim Tipo As String = row("tipo")

            'validar clave trabajador
            Dim HandCompanyInfo As HandCompanyEntityObject = ParseClaveTrabajador(ClaveTrabajador, _HandCompanyList)
            ' With HasPrefix, the company is matched on the original key first, and then the
            ' leading company digit is dropped. For example, 0012345 trims to 12345, loses the 1
            ' to give 2345, and pads to 002345.
            If ConfiguracionInfo.HasPrefix Then
                ClaveTrabajador = ClaveTrabajador.TrimStart("0"c).Substring(1).PadLeft(6, "0"c)
            End If

            Dim ChecadaInfo As CLS_ChecadaInfo
            Dim TrabajadorInfo As New CLS_TrabajadorInfo With {.Clave = ClaveTrabajador, .ClaveCompania = HandCompanyInfo.ClaveEmpresa, .ClaveTurno = "01"}
            ' A global database setting is switched to the matched company's database for each
            ' row, so consecutive rows can target different company databases.
            LORVAVEX.PROCNASA.GLOBAL.CONFIG.DbSystem = HandCompanyInfo.Database
            If Tipo = "*" Or Tipo = "#" Then

                If ConfiguracionInfo.HasPrefix Then
                    ' Only this variant receives the punch type, with * passed as 1 and # as 2.
                    ChecadaInfo = _RelojBAL.GetNextCheckInCheckOutEx2(TrabajadorInfo, MAX_HOURStoCHECKin, ClockDateTime, 99, 1, IIf(Tipo = "*", 1, 2))
                Else
                    ChecadaInfo = _RelojBAL.GetNextCheckInCheckOutEx(TrabajadorInfo, MAX_HOURStoCHECKin, ClockDateTime, 99, 1)
                End If

                If Not ChecadaInfo Is Nothing Then

                    ' The reader key from the file is stored with an R00 prefix; for example,
                    ' reader 5 becomes R005.
                    ChecadaInfo.ClaveLector = String.Format("R00{0}", ClaveDevice)
                    ChecadaInfo.Autoriza = ConfiguracionInfo.Usuario
                    _RelojBAL.ExecuteCheckInOrCheckOut(ChecadaInfo)

                    Return 1
                Else
                    Return 3
                End If
            End If
        Catch ex As Exception
            MyErrorLogger.WriteToEventLog(String.Format("[InsertRowTransactionEx]: {0}", ex.Message), "Espirit", EventLogEntryType.Error)
            Return 9
        End Try
    End Function

    ''' <summary>
    ''' Every column except ID is a string, so dates, times and keys keep their leading zeros.
    ''' </summary>
    Private Function ReadAndSortTransactionsFile(ByVal FileName As String) As DataTable
        Dim TransaccionesDelHandPunchDT As DataTable
        Dim TransaccionesDelHandPunchRow As DataRow
        Dim StreamReader As IO.StreamReader
        Dim LineaTransaccion As String
        Dim TransaccionFields As String()
        Dim CounterAll As Integer = 0
        Dim CounterErr As Integer = 0

        Try
            TransaccionesDelHandPunchDT = New DataTable("TRANSACCIONES")
            TransaccionesDelHandPunchDT.Columns.Add("ID", type:=System.Type.GetType("System.Int32"))
            TransaccionesDelHandPunchDT.Columns.Add("CLAVE_RELOJ", type:=System.Type.GetType("System.String"))
            TransaccionesDelHandPunchDT.Columns.Add("FECHA", type:=System.Type.GetType("System.String"))
            TransaccionesDelHandPunchDT.Columns.Add("hora", type:=System.Type.GetType("System.String"))
            TransaccionesDelHandPunchDT.Columns.Add("secuencia", type:=System.Type.GetType("System.String"))
            TransaccionesDelHandPunchDT.Columns.Add("CLAVE_TRABAJADOR", type:=System.Type.GetType("System.String"))
            TransaccionesDelHandPunchDT.Columns.Add("tipo", type:=System.Type.GetType("System.String"))

            StreamReader = New IO.StreamReader(FileName)
            While StreamReader.Peek <> -1
                LineaTransaccion = StreamReader.ReadLine()
                ' The counter increments before the blank-line check, so ID equals the physical
                ' line number even when blank lines are skipped.
                CounterAll += 1

                Try
                    'validate Line
                    If LineaTransaccion Is Nothing OrElse LineaTransaccion = String.Empty Then
                        Continue While
                    End If

                    'Parse Line
                    TransaccionFields = LineaTransaccion.Split(","c)

                    ' Built only so that a date shorter than 8 characters or a time shorter than 6
                    ' throws here. Such a line is logged and skipped, as is any line with fewer
                    ' than six comma-separated fields.
                    Dim TimeStampAux As String() = New String() {TransaccionFields(1).Substring(0, 4), TransaccionFields(1).Substring(4, 2), TransaccionFields(1).Substring(6, 2),
                                                                TransaccionFields(2).Substring(0, 2), TransaccionFields(2).Substring(2, 2), TransaccionFields(2).Substring(4, 2)}

                    TransaccionesDelHandPunchRow = TransaccionesDelHandPunchDT.NewRow
                    TransaccionesDelHandPunchRow("ID") = CounterAll
                    TransaccionesDelHandPunchRow("CLAVE_RELOJ") = TransaccionFields(0)
                    TransaccionesDelHandPunchRow("FECHA") = TransaccionFields(1)
                    TransaccionesDelHandPunchRow("hora") = TransaccionFields(2)
                    TransaccionesDelHandPunchRow("secuencia") = TransaccionFields(3)
                    TransaccionesDelHandPunchRow("CLAVE_TRABAJADOR") = TransaccionFields(4)
                    TransaccionesDelHandPunchRow("tipo") = TransaccionFields(5)
                    TransaccionesDelHandPunchDT.Rows.Add(TransaccionesDelHandPunchRow)



                Catch ex As Exception
                    CounterErr += +1
                    MyErrorLogger.WriteToEventLog(String.Format("[ReadAndSortTransactionsFile]: linea {0} invalida [{1}]: {2}", CounterAll, LineaTransaccion, ex.Message), "Espirit", EventLogEntryType.Warning)
                End Try
            End While

            StreamReader.Close()

            ' The caller does not read this view; GetAndProccessTransactions applies its own
            ' ordering through Select.
            TransaccionesDelHandPunchDT.DefaultView.Sort = "FECHA asc, hora asc"

            Return TransaccionesDelHandPunchDT
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function GetTransactionFromReaders(ByVal ConfiguracionInfo As ConfiguracionEntityObject) As Boolean

        ' Process.Start does not wait for the utility to exit. Leaving the Using block releases
        ' the Process object but leaves the utility running.
        Using process As New Process()
            'Pass the path and file name to the StartInfo object.
            process.StartInfo.WorkingDirectory = IO.Path.Combine(ConfiguracionInfo.ClockStationPath, "")
            process.StartInfo.FileName = IO.Path.Combine(ConfiguracionInfo.ClockStationPath, ConfiguracionInfo.ClockStationApp)
            ' The utility receives the full settings-file path as its only argument.
            process.StartInfo.Arguments = IO.Path.Combine(ConfiguracionInfo.ConfigurarionPath, ConfiguracionInfo.ConfigurationFile)

            MyErrorLogger.WriteToEventLog(String.Format("Ejecutando descarga de transacciones:{0}{1}", vbLf, vbLf) &
                                          String.Format("WD:  {0}{1}", process.StartInfo.WorkingDirectory, vbLf) &
                                          String.Format("FN:  {0}{1}", process.StartInfo.FileName, vbLf) &
                                          String.Format("ARG: {0}{1}", process.StartInfo.Arguments, vbLf), "Espirit", EventLogEntryType.Information)
            process.Start()
        End Using
    End Function

    ''' <summary>
    ''' Defaults to the first company, so an empty list throws before the Try. For key 0012345,
    ''' trimming gives 12345, prefix 1 and length 5, and a company with Prefijo 1 and Longitud 5 is
    ''' chosen. The last matching entry wins, and no match keeps the first company. An all-zero or
    ''' empty key makes Substring throw, and the error is logged.
    ''' </summary>
    Private Function ParseClaveTrabajador(ByVal ClaveTrabajador As String, ByVal HandCompaniesList As List(Of HandCompanyEntityObject)) As Object
        Dim HandCompanyInfo As HandCompanyEntityObject = HandCompaniesList(0)
        Dim PrefixCase As String
        Dim LengthCase As Integer

        Try

            ClaveTrabajador = ClaveTrabajador.TrimStart("0"c)
            PrefixCase = ClaveTrabajador.Substring(0, 1)
            LengthCase = ClaveTrabajador.Length
            For Each hcInfo As HandCompanyEntityObject In HandCompaniesList
                If hcInfo.Prefijo = PrefixCase AndAlso hcInfo.Longitud = LengthCase Then
                    HandCompanyInfo = hcInfo
                End If
            Next

            Return HandCompanyInfo

        Catch ex As Exception
            MyErrorLogger.WriteToEventLog(String.Format("[ParseClaveTrabajador]: {0}", ex.Message), "Espirit", EventLogEntryType.Error)
            Return False
        End Try
    End Function

#End Region

End Class
End Namespace
